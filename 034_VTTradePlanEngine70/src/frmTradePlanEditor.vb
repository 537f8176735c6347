Imports VTBase70
Imports VTUtility70
Imports VTBrokerageUtility70

''' <summary>
''' The trade plan editor's window: the plan editor control on a copy of a plan, with OK, which
''' has the manager validate the copy and take it, and Cancel, which drops it. It hides rather
''' than closes until the manager shuts it down.
''' </summary>
Public Class frmTradePlanEditor
    Inherits VTBase70.frmBase

    Public Event OnSetupSpreadPlan(ByVal oTradePlan As ITradePlan)
    Public Event OnValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bRequireBrokerStop As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String)
    Public Event OnCancelEdit()
    Public Event OnUpdateTradePlan()
    Public Event OnCreateStop(ByRef oStop As CStopBase, ByVal sName As String)

    Private moOrderSupport As IOrderSupport
    Private moOTUtility As IOTUtility
    Private mcolStops As SortedList
    Private mbRequireBrokerStop As Boolean
    Private mnActiveChartHandle As Integer
    Private moTradePlan As ITradePlan
    Private mbReApply As Boolean
    Private mbLockEditing As Boolean
    Private mbShutdown As Boolean

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Trade Plan Editor")
        Me.cmdOK.Text = TL("&OK")
        Me.cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' colStops names the stops (by name, their ProgIDs) the plan's virtuals can use;
    ''' dCurrentClose prices the orders; bRequireBrokerStop is asked of the plan on OK. The window
    ''' stays above the chart nActiveChartHandle.
    ''' </summary>
    Friend Sub Initialize(ByVal oOrderSupport As IOrderSupport, ByVal oOTUtility As IOTUtility, ByVal colStops As SortedList, ByVal dCurrentClose As Double,
                          ByVal bRequireBrokerStop As Boolean, ByVal nActiveChartHandle As Integer)
        moOrderSupport = oOrderSupport
        moOTUtility = oOTUtility
        mcolStops = colStops
        mbRequireBrokerStop = bRequireBrokerStop
        mnActiveChartHandle = nActiveChartHandle

        ctlEditor.Initialize(oOrderSupport, colStops, dCurrentClose, Nothing)
    End Sub

    ''' <summary>
    ''' Shows a copy of oTradePlan for editing, at its current step; oDP is its symbol's data, for
    ''' the order editor. bReApply lets the user pick the step to start from; bLockEditing shows
    ''' the plan read-only.
    ''' </summary>
    Friend Sub EditTradePlan(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase, ByVal bReApply As Boolean, ByVal bLockEditing As Boolean)
        moTradePlan = oTradePlan.Clone(mcolStops, moOTUtility)
        mbReApply = bReApply
        mbLockEditing = bLockEditing

        ' Spread plans are edited in their template form.
        RaiseEvent OnSetupSpreadPlan(moTradePlan)

        ctlEditor.DP = oDP
        ctlEditor.EditTradePlan(moTradePlan, moTradePlan.CurrentStep, -1, bReApply, bLockEditing)
        cmdOK.Enabled = Not bLockEditing

        Me.Show()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' The plan as edited.
    ''' </summary>
    Friend Sub GetValues(ByRef oTradePlan As ITradePlan)
        oTradePlan = moTradePlan
    End Sub

    ''' <summary>
    ''' Takes the rebuilt stop list: the plan's conditions get their stops anew and are shown again.
    ''' </summary>
    Friend Sub UpdateSDKCollections(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
        mcolStops = colStops
        moOTUtility = oOTUtility
        If moTradePlan Is Nothing Then Exit Sub

        moTradePlan.EnsureConditions(mcolStops, moOTUtility)
        ctlEditor.EditTradePlan(moTradePlan, moTradePlan.CurrentStep, -1, mbReApply, mbLockEditing)
    End Sub

    ''' <summary>
    ''' Keeps the editor's grid layout and closes the window for good.
    ''' </summary>
    Friend Sub Shutdown()
        Dim sCookie As String = String.Empty
        Try
            Dim oIni As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
            ctlEditor.Terminate(oIni)
            oIni.Dispose()

            mbShutdown = True
            Me.Close()
            Me.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, False)
        End Try
    End Sub

    Private Sub frmTradePlanEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sCookie As String = String.Empty
        Try
            CFormUtils.SetParentWindow(mnActiveChartHandle, Me.Handle.ToInt32)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try
    End Sub

    ''' <summary>
    ''' The user's close is a Cancel; only Shutdown, the owner's close and the program's end close
    ''' the window.
    ''' </summary>
    Private Sub frmTradePlanEditor_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Dim sCookie As String = String.Empty
        Try
            If mbShutdown OrElse e.CloseReason <> CloseReason.UserClosing Then Exit Sub
            e.Cancel = True
            Me.Hide()
            RaiseEvent OnCancelEdit()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sCookie As String = String.Empty
        Try
            Dim nError As ITradePlan.enuValidationError = ITradePlan.enuValidationError.enuNoError
            Dim sError As String = String.Empty

            RaiseEvent OnValidateTradePlan(moTradePlan, moOrderSupport, mbRequireBrokerStop, nError, sError)
            If nError <> ITradePlan.enuValidationError.enuNoError Then
                MsgBox(sError, MsgBoxStyle.Information, TL("Invalid Trade Plan"))
                Exit Sub
            End If

            Me.Hide()
            RaiseEvent OnUpdateTradePlan()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sCookie As String = String.Empty
        Try
            Me.Hide()
            RaiseEvent OnCancelEdit()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try
    End Sub

    Private Sub ctlEditor_OnCreateStop(ByRef oStop As CStopBase, ByVal sName As String) Handles ctlEditor.OnCreateStop
        RaiseEvent OnCreateStop(oStop, sName)
    End Sub

    Private Sub ctlEditor_OnRefreshChart() Handles ctlEditor.OnRefreshChart
        Dim sCookie As String = String.Empty
        Try
            If moTradePlan Is Nothing OrElse moOTUtility Is Nothing Then Exit Sub
            moOTUtility.RefreshChart(moTradePlan.Symbol, moTradePlan.Country, moTradePlan.Exchange, moTradePlan.SymbolType)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try
    End Sub

End Class
