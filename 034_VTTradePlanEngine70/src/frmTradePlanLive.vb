Imports VTBase70
Imports System.Runtime.InteropServices

''' <summary>
''' Edits a trade plan that is already running on a chart's symbol: its steps in the editor
''' control, or another template in its place. Submit hands the changed plan to the owner
''' (OnSubmitPlan); closing the window raises OnSessionClosed.
''' </summary>
Friend Class frmTradePlanLive
    Inherits VTBase70.frmBase

#Region "Declarations"
    Friend Event OnSubmitPlan()
    Friend Event OnLoadTemplate(ByVal sTemplate As String, ByVal sProfile As String, ByVal bLong As Boolean, ByVal dLastClose As Double, ByRef bCopyLongPlan As Boolean)
    Friend Event OnValidateTradePlan(ByVal oTradePlan As VTBase70.ITradePlan, ByVal oOrderSupport As VTBase70.IOrderSupport, ByVal bRequireBrokerStop As Boolean, ByRef nError As VTBase70.ITradePlan.enuValidationError, ByRef sError As String)
    Friend Event OnCloneTradePlan(ByVal oSourcePlan As VTBase70.ITradePlan, ByRef oClone As VTBase70.ITradePlan)
    Friend Event OnSessionClosed()

    Private moOrderSupport As VTBase70.IOrderSupport
    Private moOTUtility As VTBase70.IOTUtility
    Private moTradePlan As VTBase70.ITradePlan
    Private moDP As CNSDPBase
    Private mcolStops As SortedList
    Private moTradePlanEditor As frmTradePlanEditor
    Private mnActiveChartHandle As Integer
    Private mbCopyLongPlan As Boolean
    Private mbRequireBrokerStop As Boolean
    Private mbLoading As Boolean
    Private mbShutdown As Boolean
    Private mbClosing As Boolean
#End Region

#Region "Form Initialization and Closing"
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Edit Trade Plan") & " - " & moDP.Symbol
        Me.lblTemplate.Text = TL("Plan:")
        Me.cmdEditPlan.Text = TL("&Edit Plan...")
        Me.cmdSubmit.Text = TL("&Submit")
        Me.cmdCancel.Text = TL("&Cancel")
    End Sub

    Private Sub frmTradePlanLive_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sNFE As String = String.Empty
        Try
            Dim oIni As New VTUtility70.CIni(VTBrokerageUtility70.CDBUtils.BrokerageDBPath, VTBrokerageUtility70.CDBUtils.INITableName)
            mbRequireBrokerStop = oIni.LoadData("Brokerage Options", "RequireBrokerStopForIntegratedBrokerage", True)
            oIni.Dispose()

            ' The window stays above the chart it was opened from.
            VTBrokerageUtility70.CFormUtils.SetParentWindow(mnActiveChartHandle, Me.Handle.ToInt32)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub frmTradePlanLive_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        mbClosing = True
    End Sub

    Private Sub frmTradePlanLive_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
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

    ''' <summary>
    ''' Another template replaces the plan, on the plan's side, at the last close (no profile: the
    ''' template is taken as it is).
    ''' </summary>
    Private Sub cmbTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTemplates.SelectedIndexChanged
        Dim sNFE As String = String.Empty
        Try
            If Not mbLoading AndAlso cmbTemplates.SelectedIndex >= 0 Then
                RaiseEvent OnLoadTemplate(cmbTemplates.Text, String.Empty, moTradePlan.LongSide, moDP.Close(moDP.NumRec - 1), mbCopyLongPlan)
            End If
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub ctlPlanEditor_OnCreateStop(ByRef oStop As VTBase70.CStopBase, ByVal sName As String) Handles ctlPlanEditor.OnCreateStop
        Dim sNFE As String = String.Empty
        Try
            oStop = moOTUtility.CreateStop(CStr(mcolStops(sName)))
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    ''' <summary>
    ''' The owner's plan editor window edits a copy of the plan from its current step on; its
    ''' changes come back through SetupTradePlan.
    ''' </summary>
    Private Sub cmdEditPlan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditPlan.Click
        Dim sNFE As String = String.Empty
        Try
            moTradePlanEditor.EditTradePlan(moTradePlan, moDP, True, False)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sNFE As String = String.Empty
        Try
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    ''' <summary>
    ''' The changed plan is submitted only once the owner finds it valid; the window then closes.
    ''' </summary>
    Private Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSubmit.Click
        Dim sNFE As String = String.Empty
        Dim nError As VTBase70.ITradePlan.enuValidationError
        Dim sError As String = String.Empty
        Try
            ' With no one listening the plan counts as valid.
            nError = VTBase70.ITradePlan.enuValidationError.enuNoError
            RaiseEvent OnValidateTradePlan(moTradePlan, moOrderSupport, mbRequireBrokerStop, nError, sError)
            If nError <> VTBase70.ITradePlan.enuValidationError.enuNoError Then
                If Not VTUtility70.modUtilityMain.gbAutoTesting Then MsgBox(sError, MsgBoxStyle.Information, TL("Edit Trade Plan"))
                Exit Sub
            End If

            RaiseEvent OnSubmitPlan()
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

#End Region

#Region "Methods / Properties"

    ''' <summary>
    ''' Fills the window for the running plan of the chart's symbol. The plan is edited in the
    ''' window's editor control, whose stops are the program's scan stops, or in oTradePlanEditor,
    ''' the owner's plan editor window (Edit Plan). Another template can take the plan's place only
    ''' when colTemplateNames lists the templates.
    ''' </summary>
    Friend Sub Initialize(ByVal oOrderSupport As VTBase70.IOrderSupport, ByVal oOTUtility As VTBase70.IOTUtility, ByVal oTradePlanEditor As frmTradePlanEditor,
                          ByVal oTradePlan As VTBase70.ITradePlan, ByVal oDP As CNSDPBase, ByVal nActiveChartHandle As Integer,
                          Optional ByVal colTemplateNames As List(Of String) = Nothing)
        moOrderSupport = oOrderSupport
        moOTUtility = oOTUtility
        moTradePlanEditor = oTradePlanEditor
        moDP = oDP
        mnActiveChartHandle = nActiveChartHandle
        mcolStops = oOTUtility.GetSDKCollection(VTBase70.IOTUtility.enuSDKCollectionType.enuStops)
        ' Without a list from the program the plan's virtuals offer only OmniScript.
        If mcolStops Is Nothing Then mcolStops = New SortedList

        mbLoading = True
        Try
            If colTemplateNames IsNot Nothing Then
                For Each sTemplate As String In colTemplateNames
                    cmbTemplates.Items.Add(sTemplate)
                Next
            End If
            cmbTemplates.Enabled = cmbTemplates.Items.Count > 0
            cmdEditPlan.Enabled = oTradePlanEditor IsNot Nothing
        Finally
            mbLoading = False
        End Try

        ctlPlanEditor.Initialize(oOrderSupport, mcolStops, oDP.Close(oDP.NumRec - 1), Nothing)
        ctlPlanEditor.DP = oDP
        SetupTradePlan(oTradePlan, False)
    End Sub

    ''' <summary>
    ''' Shows a plan in the window. The window works on its own copy (OnCloneTradePlan), so the
    ''' caller's plan is left as it is until the owner takes the copy on submit.
    ''' </summary>
    Friend Sub SetupTradePlan(ByVal oTradePlan As VTBase70.ITradePlan, ByVal bCopyLongPlan As Boolean)
        Dim oClone As VTBase70.ITradePlan = Nothing

        RaiseEvent OnCloneTradePlan(oTradePlan, oClone)
        If oClone IsNot Nothing Then oTradePlan = oClone
        moTradePlan = oTradePlan
        mbCopyLongPlan = bCopyLongPlan

        mbLoading = True
        Try
            If cmbTemplates.Items.Contains(If(oTradePlan.TradePlanBase, String.Empty)) Then cmbTemplates.SelectedItem = oTradePlan.TradePlanBase
        Finally
            mbLoading = False
        End Try

        ' The steps already run stay as they are; the plan is edited from its current step on.
        ctlPlanEditor.EditTradePlan(moTradePlan, Math.Max(moTradePlan.CurrentStep, 0), 0, True, False)
    End Sub

    ''' <summary>
    ''' The plan as edited. The window places no orders outside the plan, so the list is empty.
    ''' </summary>
    Friend Sub GetValues(ByRef oTradePlan As VTBase70.ITradePlan, ByRef colOrders As List(Of VTBase70.ITradePlanOrder))
        oTradePlan = moTradePlan
        colOrders = New List(Of VTBase70.ITradePlanOrder)
    End Sub

    Friend Sub GetCurrentSelections(ByRef nStep As Integer, ByRef nCondition As Integer)
        Dim bLocked As Boolean
        ctlPlanEditor.GetCurrentSelections(nStep, nCondition, bLocked)
    End Sub

    ''' <summary>
    ''' Shows the plan again (after the owner changed it), keeping the selected step and condition.
    ''' </summary>
    Friend Sub RefreshPlanView()
        Dim nStep As Integer, nCondition As Integer, bLocked As Boolean

        ctlPlanEditor.GetCurrentSelections(nStep, nCondition, bLocked)
        ctlPlanEditor.EditTradePlan(moTradePlan, Math.Max(nStep, 0), Math.Max(nCondition, 0), True, False)
    End Sub

    Friend Function SymbolMatch(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Return moDP.Symbol = sSymbol AndAlso moDP.Country = sCountry AndAlso moDP.Exchange = sExchange AndAlso moDP.SymbolType = nSymbolType
    End Function

    Friend Sub GetSymbolPC(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType,
                           ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)
        sSymbol = moDP.Symbol
        sCountry = moDP.Country
        sExchange = moDP.Exchange
        nSymbolType = moDP.SymbolType
        nPeriodicity = moDP.Periodicity
        nCompression = moDP.Compression
    End Sub

    Friend ReadOnly Property SymbolType() As enuSymbolType
        Get
            Return moDP.SymbolType
        End Get
    End Property

    Friend ReadOnly Property CopyLongPlan() As Boolean
        Get
            Return mbCopyLongPlan
        End Get
    End Property

    ''' <summary>
    ''' Saves the editor's grid settings and closes the window without raising OnSessionClosed.
    ''' </summary>
    Friend Sub Shutdown()
        If mbShutdown Then Exit Sub
        mbShutdown = True

        Dim oIni As New VTUtility70.CIni(VTBrokerageUtility70.CDBUtils.BrokerageDBPath, VTBrokerageUtility70.CDBUtils.INITableName)
        ctlPlanEditor.Terminate(oIni)
        oIni.Dispose()
        If Not mbClosing AndAlso Not Me.IsDisposed Then Me.Close()
    End Sub

#End Region

End Class
