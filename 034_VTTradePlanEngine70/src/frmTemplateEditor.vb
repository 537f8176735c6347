Imports VTBase70
Imports System.Runtime.InteropServices

''' <summary>
''' Edits a trade plan template: its target, its long and short plans (in the editor control) and
''' whether the short plan is a copy of the long one. Loading, saving and managing the templates
''' are the owner's work, asked for through the events.
''' </summary>
Friend Class frmTemplateEditor
    Inherits VTBase70.frmBase

#Region "Declarations"
    Friend Event OnLoadTemplate(ByVal sTemplate As String)
    Friend Event OnSaveTemplate(ByVal oTemplate As VTBase70.ITradePlanTemplate)
    Friend Event OnSaveAsTemplate()
    Friend Event OnUpdateTemplate()
    Friend Event OnManageTemplates()
    Friend Event OnCloneTradePlan(ByVal oSourcePlan As VTBase70.ITradePlan, ByRef oClone As VTBase70.ITradePlan)
    Friend Event OnCreateStop(ByRef oStop As VTBase70.CStopBase, ByVal sName As String)

    Private moTemplate As VTBase70.ITradePlanTemplate
    Private meEntryType As VTBase70.ITradePlan.enuEntryType
    Private msStrategyName As String
    Private mnParentHandle As Integer
    Private mbStrategyEdit As Boolean
    Private mbLockEditing As Boolean
    Private mbNewTemplate As Boolean
    Private mbIsDialog As Boolean
    Private mbLoading As Boolean
    Private mbShutdown As Boolean
#End Region

#Region "Form Initialization and Closing"
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Trade Plan Template Editor")
        If Not String.IsNullOrEmpty(msStrategyName) Then Me.Text &= " - " & msStrategyName
        Me.lblTemplate.Text = TL("Template:")
        Me.lblTarget.Text = TL("Target:")
        Me.optLong.Text = TL("Long plan")
        Me.optShort.Text = TL("Short plan")
        Me.chkCopyLong.Text = TL("Short plan copies the long plan")
        Me.cmdManage.Text = TL("&Manage...")
        Me.cmdSaveAs.Text = TL("Save &As...")
        Me.cmdSave.Text = TL("&Save")
        Me.cmdClose.Text = TL("&Close")
    End Sub

    Private Sub frmTemplateEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sNFE As String = String.Empty
        Try
            If Not Me.Modal Then VTBrokerageUtility70.CFormUtils.SetParentWindow(mnParentHandle, Me.Handle.ToInt32)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub
#End Region

#Region "Control Events"

    Private Sub cmbTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTemplates.SelectedIndexChanged
        Dim sNFE As String = String.Empty
        Try
            ' The owner loads the template and hands it back through EditTemplate.
            If Not mbLoading AndAlso cmbTemplates.SelectedIndex >= 0 Then RaiseEvent OnLoadTemplate(cmbTemplates.Text)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub optLong_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLong.CheckedChanged
        Dim sNFE As String = String.Empty
        Try
            If Not mbLoading Then ShowPlan()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub chkCopyLong_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCopyLong.CheckedChanged
        Dim sNFE As String = String.Empty
        Try
            If Not mbLoading Then EnableSides()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub ctlPlanEditor_OnCreateStop(ByRef oStop As VTBase70.CStopBase, ByVal sName As String) Handles ctlPlanEditor.OnCreateStop
        RaiseEvent OnCreateStop(oStop, sName)
    End Sub

    ''' <summary>
    ''' A strategy's template goes back to the caller; a new template without a name is saved
    ''' through Save As, which asks for one.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim sNFE As String = String.Empty
        Dim oTemplate As VTBase70.ITradePlanTemplate = Nothing
        Try
            If mbStrategyEdit Then
                ' The caller reads it through GetValues once the dialog returns OK.
            ElseIf Not mbNewTemplate Then
                RaiseEvent OnUpdateTemplate()
            ElseIf String.IsNullOrEmpty(moTemplate.TemplateName) Then
                RaiseEvent OnSaveAsTemplate()
                ' The owner hands a saved template back through AddTemplate; without a name it
                ' stays new and the window stays open.
                If mbNewTemplate Then Exit Sub
            Else
                GetValues(oTemplate, meEntryType)
                RaiseEvent OnSaveTemplate(oTemplate)
                mbNewTemplate = False
            End If

            If mbIsDialog Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub cmdSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveAs.Click
        Dim sNFE As String = String.Empty
        Try
            RaiseEvent OnSaveAsTemplate()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub cmdManage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdManage.Click
        Dim sNFE As String = String.Empty
        Try
            RaiseEvent OnManageTemplates()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim sNFE As String = String.Empty
        Try
            Me.Close()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

#End Region

#Region "Methods / Properties"

    ''' <summary>
    ''' Prepares the editor control (stops, and delAddParam for the strategy's parameters) and the
    ''' template list. With bStrategyEdit the template belongs to the strategy sStrategyName (named
    ''' in the caption): Save hands it back to the caller instead of storing it. bFulcrum templates
    ''' are edited like the others.
    ''' </summary>
    Friend Sub Initialize(ByVal oOrderSupport As VTBase70.IOrderSupport, ByVal colStops As SortedList, ByVal colTemplates As List(Of String),
                          ByVal bStrategyEdit As Boolean, ByVal bFulcrum As Boolean, ByVal sStrategyName As String, ByVal nParentHandle As Integer,
                          ByVal delAddParam As VTBase70.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mbStrategyEdit = bStrategyEdit
        msStrategyName = sStrategyName
        mnParentHandle = nParentHandle

        ctlPlanEditor.Initialize(oOrderSupport, colStops, 0, delAddParam)
        cmbTarget.Items.Add(TL("Stocks / Futures"))
        cmbTarget.Items.Add(TL("Options"))
        cmbTarget.Items.Add(TL("Spreads"))
        UpdateTemplateList(colTemplates)
        cmdManage.Enabled = Not bStrategyEdit
        cmdSaveAs.Enabled = Not bStrategyEdit
    End Sub

    ''' <summary>
    ''' Shows a template. eEntryType says which sides are edited (enuLongs, enuShorts or both);
    ''' bLockEditing shows it read-only. As a dialog (bIsDialog) the window closes with OK once
    ''' the template is saved.
    ''' </summary>
    Friend Sub EditTemplate(ByVal oTemplate As VTBase70.ITradePlanTemplate, ByVal nSelectedStep As Integer, ByVal nSelectedCondition As Integer,
                            ByVal bNewTemplate As Boolean, ByVal eEntryType As VTBase70.ITradePlan.enuEntryType, ByVal bIsDialog As Boolean,
                            ByVal bLockEditing As Boolean)
        moTemplate = oTemplate
        mbNewTemplate = bNewTemplate
        meEntryType = eEntryType
        mbIsDialog = bIsDialog
        mbLockEditing = bLockEditing

        mbLoading = True
        Try
            If cmbTemplates.Items.Contains(If(oTemplate.TemplateName, String.Empty)) Then
                cmbTemplates.SelectedItem = oTemplate.TemplateName
            Else
                cmbTemplates.SelectedIndex = -1
            End If
            cmbTarget.SelectedIndex = CInt(oTemplate.Target)
            cmbTarget.Enabled = bNewTemplate AndAlso Not bLockEditing
            chkCopyLong.Checked = oTemplate.CopyLong
            chkCopyLong.Enabled = eEntryType = VTBase70.ITradePlan.enuEntryType.enuBoth AndAlso Not mbLockEditing
            optLong.Checked = (eEntryType And VTBase70.ITradePlan.enuEntryType.enuLongs) <> 0
            optShort.Checked = Not optLong.Checked
        Finally
            mbLoading = False
        End Try
        cmdSave.Enabled = Not bLockEditing
        EnableSides()
        ctlPlanEditor.EditTradePlan(CurrentPlan, nSelectedStep, nSelectedCondition, False, mbLockEditing)
    End Sub

    ''' <summary>
    ''' The template as edited. When the short plan copies the long one, it is made from a copy of
    ''' the long plan turned to the short side.
    ''' </summary>
    Friend Sub GetValues(ByRef oTemplate As VTBase70.ITradePlanTemplate, ByRef eEntryType As VTBase70.ITradePlan.enuEntryType)
        Dim oShort As VTBase70.ITradePlan = Nothing

        If cmbTarget.SelectedIndex >= 0 Then moTemplate.Target = TemplateTarget
        moTemplate.CopyLong = chkCopyLong.Checked
        If moTemplate.CopyLong Then
            RaiseEvent OnCloneTradePlan(moTemplate.LongPlan, oShort)
            If oShort IsNot Nothing Then
                oShort.SetDirection(VTBase70.IOrder.enuOrderAction.enuSellShort)
                oShort.LongSide = False
                moTemplate.ShortPlan = oShort
            End If
        End If
        oTemplate = moTemplate
        eEntryType = meEntryType
    End Sub

    ''' <summary>
    ''' A template saved under a new name joins the list and becomes the one edited.
    ''' </summary>
    Friend Sub AddTemplate(ByVal oTemplate As VTBase70.ITradePlanTemplate)
        moTemplate = oTemplate
        mbNewTemplate = False
        mbLoading = True
        Try
            If Not cmbTemplates.Items.Contains(oTemplate.TemplateName) Then cmbTemplates.Items.Add(oTemplate.TemplateName)
            cmbTemplates.SelectedItem = oTemplate.TemplateName
            cmbTarget.Enabled = False
        Finally
            mbLoading = False
        End Try
    End Sub

    Friend Sub UpdateTemplateList(ByVal colTemplates As List(Of String))
        Dim sSelected As String = cmbTemplates.Text

        mbLoading = True
        Try
            cmbTemplates.Items.Clear()
            For Each sTemplate As String In colTemplates
                cmbTemplates.Items.Add(sTemplate)
            Next
            If cmbTemplates.Items.Contains(sSelected) Then cmbTemplates.SelectedItem = sSelected
        Finally
            mbLoading = False
        End Try
    End Sub

    Friend ReadOnly Property NewTemplate() As Boolean
        Get
            Return mbNewTemplate
        End Get
    End Property

    Friend ReadOnly Property TemplateTarget() As VTBase70.ITradePlanTemplate.enuTemplateTarget
        Get
            Return CType(Math.Max(cmbTarget.SelectedIndex, 0), VTBase70.ITradePlanTemplate.enuTemplateTarget)
        End Get
    End Property

    Friend ReadOnly Property IsDialog() As Boolean
        Get
            Return mbIsDialog
        End Get
    End Property

    ''' <summary>
    ''' Saves the editor control's grid settings and closes the window.
    ''' </summary>
    Friend Sub Shutdown()
        ' A window the user closed after Show is gone already, with its grids.
        If mbShutdown OrElse Me.IsDisposed Then Exit Sub
        mbShutdown = True

        Dim oIni As New VTUtility70.CIni(VTBrokerageUtility70.CDBUtils.BrokerageDBPath, VTBrokerageUtility70.CDBUtils.INITableName)
        ctlPlanEditor.Terminate(oIni)
        oIni.Dispose()
        If Me.Visible Then Me.Close()
    End Sub

    Private ReadOnly Property CurrentPlan() As VTBase70.ITradePlan
        Get
            Return If(optLong.Checked, moTemplate.LongPlan, moTemplate.ShortPlan)
        End Get
    End Property

    Private Sub ShowPlan()
        ctlPlanEditor.EditTradePlan(CurrentPlan, 0, 0, False, mbLockEditing)
    End Sub

    ''' <summary>
    ''' Only the sides the entry type allows can be chosen; a copied short plan is not edited.
    ''' </summary>
    Private Sub EnableSides()
        optLong.Enabled = (meEntryType And VTBase70.ITradePlan.enuEntryType.enuLongs) <> 0
        optShort.Enabled = (meEntryType And VTBase70.ITradePlan.enuEntryType.enuShorts) <> 0 AndAlso Not chkCopyLong.Checked
        If optShort.Checked AndAlso Not optShort.Enabled Then optLong.Checked = True
    End Sub

#End Region

End Class
