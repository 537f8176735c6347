Imports VTBase70
Imports System.Runtime.InteropServices

''' <summary>
''' Lists the trade plan templates: edit one in the template editor, make a new one from a copy,
''' remove one or make it the default. The owner does the loading, saving and removing through
''' the events; closing the window raises OnSessionClosed.
''' </summary>
Friend Class frmTemplateManager
    Inherits VTBase70.frmBase

#Region "Declarations"
    Friend Event OnLoadTemplate(ByVal sTemplate As String)
    ''' <summary>
    ''' Raised before the item leaves the list, with the target and name taken from the selected
    ''' template, so the owner can find the stored template before the row is gone.
    ''' </summary>
    Friend Event OnRemoveTemplate(ByVal nTarget As VTBase70.ITradePlanTemplate.enuTemplateTarget, ByVal sName As String)
    Friend Event OnDefaultTemplateChanged(ByVal sDefault As String)
    ''' <summary>
    ''' The handler fills oClone; a clone left as Nothing makes cmdNew_Click stop without opening
    ''' the editor.
    ''' </summary>
    Friend Event OnCloneTradePlan(ByVal oSourcePlan As VTBase70.ITradePlan, ByRef oClone As VTBase70.ITradePlan)
    ''' <summary>
    ''' Raised once for each of the two cloned plans, after both clones exist and before the new
    ''' template is built around them.
    ''' </summary>
    Friend Event OnTemplateCreated(ByRef oTradePlan As VTBase70.ITradePlan)
    Friend Event OnSessionClosed()

    ''' <summary>
    ''' Without an editor, EnableButtons keeps Edit and New disabled and ShowEditor returns at once;
    ''' Shutdown sets it back to Nothing.
    ''' </summary>
    Private moTemplateEditor As frmTemplateEditor
    Private mbStrategyEdit As Boolean
    Private mnParentHandle As Integer
    ''' <summary>
    ''' Compared with each item's text by MarkDefault to decide which row is bold; set by
    ''' UpdateTemplateList and by cmdDefault_Click.
    ''' </summary>
    Private msDefaultTemplate As String
    ''' <summary>
    ''' Set in FormClosing so that a Shutdown arriving while the window is already closing does not
    ''' call Close a second time.
    ''' </summary>
    Private mbClosing As Boolean
    ''' <summary>
    ''' Set by Shutdown before it closes the window; it makes a repeated Shutdown do nothing and
    ''' keeps FormClosed from raising OnSessionClosed.
    ''' </summary>
    Private mbShutdown As Boolean
#End Region

#Region "Form Initialization and Closing"
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Trade Plan Templates")
        Me.colName.Text = TL("Template")
        Me.colTarget.Text = TL("Target")
        Me.cmdNew.Text = TL("&New...")
        Me.cmdEdit.Text = TL("&Edit...")
        Me.cmdRemove.Text = TL("&Remove")
        Me.cmdDefault.Text = TL("Set &Default")
        Me.cmdClose.Text = TL("&Close")
    End Sub

    Private Sub frmTemplateManager_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sNFE As String = String.Empty
        Try
            ' Only a window shown modeless gets its parent from the handle stored by Initialize,
            ' so Initialize has to run before Show.
            If Not Me.Modal Then VTBrokerageUtility70.CFormUtils.SetParentWindow(mnParentHandle, Me.Handle.ToInt32)
            ' Nothing is selected yet at load, so Edit, New, Remove and Set Default start
            ' disabled.
            EnableButtons()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub frmTemplateManager_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' FormClosing comes before FormClosed, so the flag is already set when Shutdown is called
        ' during the close.
        mbClosing = True
    End Sub

    Private Sub frmTemplateManager_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim sNFE As String = String.Empty
        Try
            ' A close asked for through Shutdown is not reported back to the owner.
            If Not mbShutdown Then RaiseEvent OnSessionClosed()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub
#End Region

#Region "Control Events"

    Private Sub lvwTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwTemplates.SelectedIndexChanged
        EnableButtons()
    End Sub

    ''' <summary>
    ''' A double-click on the list also lands here; the cmdEdit.Enabled check makes it do nothing
    ''' when no row is selected or there is no editor, which also keeps SelectedTemplate from being
    ''' read without a selection.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click, lvwTemplates.DoubleClick
        Dim sNFE As String = String.Empty
        Try
            ' The owner loads the template and hands it back through EditTemplate.
            If cmdEdit.Enabled Then RaiseEvent OnLoadTemplate(SelectedTemplate.TemplateName)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    ''' <summary>
    ''' A new template starts as a copy of the selected one's plans, without a name; the editor
    ''' asks for the name when it is saved.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        Dim sNFE As String = String.Empty
        Dim oSource As VTBase70.ITradePlanTemplate
        Dim oNew As VTBase70.ITradePlanTemplate
        Dim oLong As VTBase70.ITradePlan = Nothing
        Dim oShort As VTBase70.ITradePlan = Nothing
        Try
            ' The New button is enabled only with a selection, which SelectedTemplate needs.
            oSource = SelectedTemplate
            RaiseEvent OnCloneTradePlan(oSource.LongPlan, oLong)
            RaiseEvent OnCloneTradePlan(oSource.ShortPlan, oShort)
            ' Both sides have to be cloned; if either clone is missing, OnTemplateCreated is not
            ' raised and no template is made.
            If oLong Is Nothing OrElse oShort Is Nothing Then Exit Sub
            RaiseEvent OnTemplateCreated(oLong)
            RaiseEvent OnTemplateCreated(oShort)

            oNew = New CTradePlanTemplate
            ' The empty name is what frmTemplateEditor's Save checks for a new template, so saving
            ' goes through OnSaveAsTemplate, which asks for a name.
            oNew.TemplateName = String.Empty
            oNew.Target = oSource.Target
            oNew.OptionsClass = oSource.OptionsClass
            oNew.CopyLong = oSource.CopyLong
            oNew.LongPlan = oLong
            oNew.ShortPlan = oShort
            ' bNewTemplate True lets the editor change the target; CopyLong decides whether only
            ' the long side can be edited.
            ShowEditor(oNew, True, oNew.CopyLong)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Dim sNFE As String = String.Empty
        Dim oTemplate As VTBase70.ITradePlanTemplate
        Try
            oTemplate = SelectedTemplate
            ' During automated tests the question is skipped and the template is removed at once.
            If Not VTUtility70.modUtilityMain.gbAutoTesting Then
                If MsgBox(TL("Remove the trade plan template '%1'?", oTemplate.TemplateName), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("Trade Plan Templates")) <> MsgBoxResult.Yes Then Exit Sub
            End If
            ' The owner removes the stored template first; the selection is still the same row
            ' because the MsgBox above is modal.
            RaiseEvent OnRemoveTemplate(oTemplate.Target, oTemplate.TemplateName)
            lvwTemplates.Items.Remove(lvwTemplates.SelectedItems(0))
            ' After the row is removed nothing is selected, so the buttons that need a selection
            ' are disabled again.
            EnableButtons()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub cmdDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefault.Click
        Dim sNFE As String = String.Empty
        Try
            ' The field is set before MarkDefault runs, which bolds only the row with this name.
            msDefaultTemplate = SelectedTemplate.TemplateName
            RaiseEvent OnDefaultTemplateChanged(msDefaultTemplate)
            MarkDefault()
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
    ''' oTemplateEditor is the editor the templates are edited in; without one (bStrategyEdit, the
    ''' window opened from the editor itself) templates are only removed or made the default here.
    ''' </summary>
    Friend Sub Initialize(ByVal oTemplateEditor As frmTemplateEditor, ByVal bStrategyEdit As Boolean, ByVal nParentHandle As Integer)
        moTemplateEditor = oTemplateEditor
        mbStrategyEdit = bStrategyEdit
        mnParentHandle = nParentHandle
    End Sub

    Friend Sub UpdateTemplateList(ByVal colTemplates As List(Of VTBase70.ITradePlanTemplate), ByVal sDefaultTemplate As String)
        Dim oItem As ListViewItem

        ' Stored before the list is filled so that MarkDefault below can compare each row's text
        ' with it.
        msDefaultTemplate = sDefaultTemplate
        ' BeginUpdate and EndUpdate keep the list from repainting as each row is added.
        lvwTemplates.BeginUpdate()
        lvwTemplates.Items.Clear()
        For Each oTemplate As VTBase70.ITradePlanTemplate In colTemplates
            ' The row text is the name, sub-item 1 is the target text, and the Tag keeps the
            ' template object that SelectedTemplate casts back.
            oItem = lvwTemplates.Items.Add(oTemplate.TemplateName)
            oItem.SubItems.Add(TargetText(oTemplate.Target))
            oItem.Tag = oTemplate
        Next
        lvwTemplates.EndUpdate()
        MarkDefault()
        ' Clearing the list drops the selection, so this disables the buttons until a row is
        ' chosen.
        EnableButtons()
    End Sub

    ''' <summary>
    ''' Opens a template the owner loaded (OnLoadTemplate) in the editor. With bCopyLong the
    ''' short plan is the long one's copy, so only the long side is edited.
    ''' </summary>
    Friend Sub EditTemplate(ByVal oTemplate As VTBase70.ITradePlanTemplate, ByVal bCopyLong As Boolean)
        ShowEditor(oTemplate, False, bCopyLong)
    End Sub

    ''' <summary>
    ''' Puts a saved template in place of the selected one (its name may have changed).
    ''' </summary>
    Friend Sub UpdateTemplateData(ByVal oTemplate As VTBase70.ITradePlanTemplate)
        ' Without a selection there is no row to replace, and the template is not added.
        If lvwTemplates.SelectedItems.Count = 0 Then Exit Sub
        With lvwTemplates.SelectedItems(0)
            .Text = oTemplate.TemplateName
            ' SubItems(1) is the target column added in UpdateTemplateList; SubItems(0) is the row
            ' text itself.
            .SubItems(1).Text = TargetText(oTemplate.Target)
            .Tag = oTemplate
        End With
        ' The name may have changed, so which row is bold is worked out again.
        MarkDefault()
    End Sub

    Friend ReadOnly Property StrategyEdit() As Boolean
        Get
            Return mbStrategyEdit
        End Get
    End Property

    ''' <summary>
    ''' Closes the window without raising OnSessionClosed.
    ''' </summary>
    Friend Sub Shutdown()
        If mbShutdown Then Exit Sub
        mbShutdown = True
        moTemplateEditor = Nothing
        ' A window that is already closing or disposed is not closed again; since mbShutdown is
        ' set first, FormClosed skips OnSessionClosed.
        If Not mbClosing AndAlso Not Me.IsDisposed Then Me.Close()
    End Sub

    Private Sub ShowEditor(ByVal oTemplate As VTBase70.ITradePlanTemplate, ByVal bNewTemplate As Boolean, ByVal bCopyLong As Boolean)
        Dim eEntryType As VTBase70.ITradePlan.enuEntryType

        If moTemplateEditor Is Nothing Then Exit Sub
        ' For example, with bCopyLong True the editor gets enuLongs: chkCopyLong is disabled
        ' because the entry type is not enuBoth, optLong is checked, and EnableSides disables
        ' optShort.
        eEntryType = If(bCopyLong, VTBase70.ITradePlan.enuEntryType.enuLongs, VTBase70.ITradePlan.enuEntryType.enuBoth)
        ' bIsDialog True makes the editor close with OK once the template is saved; editing is not
        ' locked, and the first step and condition are selected.
        moTemplateEditor.EditTemplate(oTemplate, 0, 0, bNewTemplate, eEntryType, True, False)
        ' ShowDialog blocks until the editor closes, with this window as its owner.
        moTemplateEditor.ShowDialog(Me)
    End Sub

    Private ReadOnly Property SelectedTemplate() As VTBase70.ITradePlanTemplate
        Get
            ' Reads SelectedItems(0) directly, so every caller runs only while a row is selected.
            Return CType(lvwTemplates.SelectedItems(0).Tag, VTBase70.ITradePlanTemplate)
        End Get
    End Property

    Private Sub MarkDefault()
        For Each oItem As ListViewItem In lvwTemplates.Items
            If oItem.Text = msDefaultTemplate Then
                oItem.Font = New Font(lvwTemplates.Font, FontStyle.Bold)
            Else
                oItem.Font = lvwTemplates.Font
            End If
        Next
    End Sub

    Private Sub EnableButtons()
        Dim bSelected As Boolean = lvwTemplates.SelectedItems.Count > 0

        ' New opens the editor as well, so it needs both a selection and an editor; Remove and Set
        ' Default need only a selection.
        cmdEdit.Enabled = bSelected AndAlso moTemplateEditor IsNot Nothing
        cmdNew.Enabled = cmdEdit.Enabled
        cmdRemove.Enabled = bSelected
        cmdDefault.Enabled = bSelected
    End Sub

    ''' <summary>
    ''' Any target other than Options or Spreads shows "Stocks / Futures"; these are the same texts
    ''' the editor puts in its target list.
    ''' </summary>
    Private Shared Function TargetText(ByVal nTarget As VTBase70.ITradePlanTemplate.enuTemplateTarget) As String
        Select Case nTarget
            Case VTBase70.ITradePlanTemplate.enuTemplateTarget.enuOptions
                Return TL("Options")
            Case VTBase70.ITradePlanTemplate.enuTemplateTarget.enuSpreads
                Return TL("Spreads")
            Case Else
                Return TL("Stocks / Futures")
        End Select
    End Function

#End Region

End Class
