Imports VTBase70
Imports System.Runtime.InteropServices

''' <summary>
''' Sets up a trade plan on a chart's symbol: the template, the side, the account, the quantity
''' and the entry price, with the plan's steps in the editor control. Submit hands the plan to the
''' owner (OnSubmitPlan); closing the window raises OnSessionClosed.
''' </summary>
Friend Class frmTradePlanSetup
    Inherits VTBase70.frmBase

#Region "Declarations"
    ''' <summary>
    ''' Raised only after the input check, the optional position check and the owner's validation
    ''' have all passed; the owner can then read the plan through GetValues while the window is
    ''' still open, because Close comes after it.
    ''' </summary>
    Friend Event OnSubmitPlan()
    ''' <summary>
    ''' LoadTemplate raises this with the profile from Initialize, the checked side and
    ''' mdEntryPrice. The field mbCopyLongPlan is passed ByRef, so a handler can change the value
    ''' that the CopyLongPlan property later reports.
    ''' </summary>
    Friend Event OnLoadTemplate(ByVal sTemplate As String, ByVal sProfile As String, ByVal bLong As Boolean, ByVal dLastClose As Double, ByRef bCopyLongPlan As Boolean)
    ''' <summary>
    ''' The handler reports through ByRef nError and sError. Any value other than enuNoError stops
    ''' the submit, and sError is shown through ShowError.
    ''' </summary>
    Friend Event OnValidateTradePlan(ByVal oTradePlan As VTBase70.ITradePlan, ByVal oOrderSupport As VTBase70.IOrderSupport, ByVal bRequireBrokerStop As Boolean, ByRef nError As VTBase70.ITradePlan.enuValidationError, ByRef sError As String)
    ''' <summary>
    ''' oTradePlan is passed ByRef as the field moTradePlan itself, so a handler can replace the
    ''' window's plan. A False bApplied stops the submit.
    ''' </summary>
    Friend Event OnPositionCheck(ByVal oDP As VTBase70.CNSDPBase, ByRef oTradePlan As VTBase70.ITradePlan, ByRef bApplied As Boolean)
    ''' <summary>
    ''' A handler that leaves oClone as Nothing makes SetupTradePlan keep the caller's plan object
    ''' as the window's plan.
    ''' </summary>
    Friend Event OnCloneTradePlan(ByVal oSourcePlan As VTBase70.ITradePlan, ByRef oClone As VTBase70.ITradePlan)
    ''' <summary>
    ''' The quantity is 0 when the quantity box does not hold a number.
    ''' </summary>
    Friend Event OnLaunchOptionFinder(ByVal oDP As CNSDPBase, ByVal sTemplate As String, ByVal fInitialQuantity As Single)
    ''' <summary>
    ''' FormClosed raises this for Cancel, Submit and the user's close, but not when Shutdown
    ''' started the close.
    ''' </summary>
    Friend Event OnSessionClosed()

    Private moOrderSupport As VTBase70.IOrderSupport
    Private moOTUtility As VTBase70.IOTUtility
    Private moTradePlan As VTBase70.ITradePlan
    Private moDP As CNSDPBase
    ''' <summary>
    ''' Stop names mapped to ProgIDs, used by ctlPlanEditor_OnCreateStop. Initialize replaces
    ''' Nothing with an empty list, so this field is never Nothing after Initialize.
    ''' </summary>
    Private mcolStops As SortedList
    Private moTradePlanEditor As frmTradePlanEditor
    ''' <summary>
    ''' Passed unchanged to every OnLoadTemplate raised by LoadTemplate.
    ''' </summary>
    Private msProfile As String
    Private mnActiveChartHandle As Integer
    Private mbCopyLongPlan As Boolean
    ''' <summary>
    ''' Read from the brokerage settings on Load and passed to every validation on submit.
    ''' </summary>
    Private mbRequireBrokerStop As Boolean
    ''' <summary>
    ''' True while the window fills or changes its own controls, so that the template and side
    ''' handlers do not raise OnLoadTemplate for those changes.
    ''' </summary>
    Private mbLoading As Boolean
    ''' <summary>
    ''' Makes Shutdown run only once, and keeps FormClosed from raising OnSessionClosed for a close
    ''' that Shutdown started.
    ''' </summary>
    Private mbShutdown As Boolean
    ''' <summary>
    ''' Set in FormClosing, so Shutdown does not call Close on a window that is already closing.
    ''' </summary>
    Private mbClosing As Boolean
    ''' <summary>
    ''' The last positive entry price accepted. It starts at the last bar's close and is the price
    ''' used by every template load.
    ''' </summary>
    Private mdEntryPrice As Double
#End Region

#Region "Form Initialization and Closing"
    ''' <summary>
    ''' Reads moDP.Symbol for the caption, so it needs the data that Initialize sets.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Trade Plan Setup") & " - " & moDP.Symbol
        Me.fraOrderSetup.Text = TL("Initial Order Settings")
        Me.lblTemplate.Text = TL("Plan:")
        Me.optLong.Text = TL("Long")
        Me.optShort.Text = TL("Short")
        Me.lblAccount.Text = TL("Account:")
        Me.lblQuantity.Text = TL("Quantity:")
        Me.lblEntryPrice.Text = TL("Entry Price:")
        Me.chkApplyToPosition.Text = TL("Apply to open position")
        Me.cmdOptionFinder.Text = TL("&Option Finder...")
        Me.cmdEditPlan.Text = TL("&Edit Plan...")
        Me.cmdSubmit.Text = TL("&Submit")
        Me.cmdCancel.Text = TL("&Cancel")
    End Sub

    Private Sub frmTradePlanSetup_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sNFE As String = String.Empty
        Try
            Dim oIni As New VTUtility70.CIni(VTBrokerageUtility70.CDBUtils.BrokerageDBPath, VTBrokerageUtility70.CDBUtils.INITableName)
            ' The setting is read again each time a setup window loads, so a changed setting takes
            ' effect for the next window.
            mbRequireBrokerStop = oIni.LoadData("Brokerage Options", "RequireBrokerStopForIntegratedBrokerage", True)
            oIni.Dispose()

            ' The window stays above the chart it was opened from.
            VTBrokerageUtility70.CFormUtils.SetParentWindow(mnActiveChartHandle, Me.Handle.ToInt32)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub frmTradePlanSetup_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        mbClosing = True
    End Sub

    Private Sub frmTradePlanSetup_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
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
    ''' Picking a template replaces the plan. When SetupTradePlan selects the plan's own template,
    ''' mbLoading is set, so that selection reloads nothing.
    ''' </summary>
    Private Sub cmbTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTemplates.SelectedIndexChanged
        Dim sNFE As String = String.Empty
        Try
            If Not mbLoading Then LoadTemplate()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    ''' <summary>
    ''' Comparing with moTradePlan.LongSide skips the reload when SetupTradePlan has just set the
    ''' buttons to match the plan.
    ''' </summary>
    Private Sub optLong_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLong.CheckedChanged
        Dim sNFE As String = String.Empty
        Try
            ' Both buttons change together; the side is reloaded once, from the one now checked.
            If Not mbLoading AndAlso optLong.Checked <> moTradePlan.LongSide Then LoadTemplate()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub txtEntryPrice_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEntryPrice.Validated
        Dim sNFE As String = String.Empty
        Try
            ' The template's price levels are set from the entry price when it loads, so a new
            ' price reloads it.
            If IsNumeric(txtEntryPrice.Text) AndAlso CDbl(txtEntryPrice.Text) > 0 AndAlso CDbl(txtEntryPrice.Text) <> mdEntryPrice Then
                ' The price is stored before LoadTemplate runs, because LoadTemplate passes
                ' mdEntryPrice. For example, typing 25.5 over 25 reloads the template, while
                ' retyping 25, typing 0 or typing text does not.
                mdEntryPrice = CDbl(txtEntryPrice.Text)
                LoadTemplate()
            End If
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub ctlPlanEditor_OnCreateStop(ByRef oStop As VTBase70.CStopBase, ByVal sName As String) Handles ctlPlanEditor.OnCreateStop
        Dim sNFE As String = String.Empty
        Try
            ' The ProgID is looked up by the stop's name in mcolStops, and the stop is created
            ' from it.
            oStop = moOTUtility.CreateStop(CStr(mcolStops(sName)))
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub cmdOptionFinder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOptionFinder.Click
        Dim sNFE As String = String.Empty
        Dim fQuantity As Single
        Try
            ' Without a number, fQuantity keeps its default of 0.
            If IsNumeric(txtQuantity.Text) Then fQuantity = CSng(txtQuantity.Text)
            ' cmbTemplates.Text is passed as it stands, so an empty name goes out when no template
            ' is shown.
            RaiseEvent OnLaunchOptionFinder(moDP, cmbTemplates.Text, fQuantity)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    ''' <summary>
    ''' The owner's plan editor window edits a copy of the plan; its changes come back through
    ''' SetupTradePlan.
    ''' </summary>
    Private Sub cmdEditPlan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditPlan.Click
        Dim sNFE As String = String.Empty
        Try
            ' bReApply False means the editor window offers no choice of starting step, and
            ' editing is not locked.
            moTradePlanEditor.EditTradePlan(moTradePlan, moDP, False, False)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sNFE As String = String.Empty
        Try
            ' FormClosed follows this Close and raises OnSessionClosed, so the owner learns that
            ' the session ended without a plan.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    ''' <summary>
    ''' The entries go into the plan; with "Apply to open position" the owner turns the plan into
    ''' one for the open position. The plan is submitted only once the owner finds it valid, and
    ''' the window then closes.
    ''' </summary>
    Private Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSubmit.Click
        Dim sNFE As String = String.Empty
        Dim nError As VTBase70.ITradePlan.enuValidationError
        Dim sError As String = String.Empty
        Dim bApplied As Boolean
        Try
            ' The checks come first, so the CSng below only ever converts a positive number.
            If Not ValidateInput() Then Exit Sub

            ' The account and quantity are written into the plan before the position check and
            ' validation, so both of those see them.
            moTradePlan.AccountName = cmbAccounts.Text
            moTradePlan.InitialQuantity = CSng(txtQuantity.Text)

            ' The box can only be checked when Initialize found active positions.
            If chkApplyToPosition.Checked Then
                RaiseEvent OnPositionCheck(moDP, moTradePlan, bApplied)
                If Not bApplied Then
                    ShowError(TL("The trade plan could not be applied to the open position."))
                    Exit Sub
                End If
            End If

            ' With no one listening the plan counts as valid.
            nError = VTBase70.ITradePlan.enuValidationError.enuNoError
            RaiseEvent OnValidateTradePlan(moTradePlan, moOrderSupport, mbRequireBrokerStop, nError, sError)
            If nError <> VTBase70.ITradePlan.enuValidationError.enuNoError Then
                ShowError(sError)
                Exit Sub
            End If

            ' OnSubmitPlan fires before Close. The close then raises OnSessionClosed as well, so a
            ' submit reports both events, in that order.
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
    ''' Fills the window for the chart's symbol. The plan is edited in the window's editor control,
    ''' whose stops are the program's scan stops, or in oTradePlanEditor, the owner's plan editor
    ''' window (Edit Plan).
    ''' </summary>
    Friend Sub Initialize(ByVal colTemplateNames As List(Of String), ByVal oOrderSupport As VTBase70.IOrderSupport, ByVal oOTUtility As VTBase70.IOTUtility,
                          ByVal sBroker As String, ByVal oTradePlanEditor As frmTradePlanEditor, ByVal oTradePlan As VTBase70.ITradePlan,
                          ByVal oPosition As VTBase70.IPositionManager, ByVal oNSSymbol As VTBase70.INSSymbol, ByVal oDP As CNSDPBase,
                          ByVal nQuantity As Integer, ByVal nActiveChartHandle As Integer, ByVal bCopyLongPlan As Boolean,
                          ByVal bDirectionLocked As Boolean, ByVal sProfile As String)
        Dim asAccounts() As String = Nothing
        Dim nIndex As Integer

        moOrderSupport = oOrderSupport
        moOTUtility = oOTUtility
        moTradePlanEditor = oTradePlanEditor
        moDP = oDP
        msProfile = sProfile
        mnActiveChartHandle = nActiveChartHandle
        ' Index NumRec - 1 is the last bar. Its close is the starting entry price and the price
        ' the editor control prices orders at.
        mdEntryPrice = oDP.Close(oDP.NumRec - 1)
        mcolStops = oOTUtility.GetSDKCollection(VTBase70.IOTUtility.enuSDKCollectionType.enuStops)
        ' Without a list from the program the plan's virtuals offer only OmniScript.
        If mcolStops Is Nothing Then mcolStops = New SortedList

        ' mbLoading stays True while the lists and boxes are filled; the Finally clears it even if
        ' filling fails.
        mbLoading = True
        Try
            For Each sTemplate As String In colTemplateNames
                cmbTemplates.Items.Add(sTemplate)
            Next
            ' GetAccountNames fills asAccounts and returns the count, so the loop runs from 0 to
            ' count - 1; a count of 0 adds no accounts.
            For nIndex = 0 To oOrderSupport.GetAccountNames(asAccounts) - 1
                cmbAccounts.Items.Add(asAccounts(nIndex))
            Next
            txtQuantity.Text = nQuantity.ToString
            txtEntryPrice.Text = mdEntryPrice.ToString
            ' Applying to a position is offered only when there is a position manager with at
            ' least one active position.
            chkApplyToPosition.Enabled = oPosition IsNot Nothing AndAlso oPosition.NumActive > 0
            cmdEditPlan.Enabled = oTradePlanEditor IsNot Nothing
        Finally
            mbLoading = False
        End Try

        ctlPlanEditor.Initialize(oOrderSupport, mcolStops, mdEntryPrice, Nothing)
        ctlPlanEditor.DP = oDP
        ' The first plan is shown with bReApply False, the side given by the caller and the side
        ' lock given by the caller.
        SetupTradePlan(oTradePlan, False, bCopyLongPlan, bDirectionLocked)
        epValidator.SetIconAlignment(txtQuantity, ErrorIconAlignment.MiddleRight)
        epValidator.SetIconAlignment(txtEntryPrice, ErrorIconAlignment.MiddleRight)
    End Sub

    ''' <summary>
    ''' Shows a plan in the window. The window works on its own copy (OnCloneTradePlan), so the
    ''' caller's plan is left as it is.
    ''' </summary>
    Friend Sub SetupTradePlan(ByVal oTradePlan As VTBase70.ITradePlan, ByVal bReApply As Boolean, ByVal bCopyLongPlan As Boolean, ByVal bDirectionLocked As Boolean)
        Dim oClone As VTBase70.ITradePlan = Nothing

        RaiseEvent OnCloneTradePlan(oTradePlan, oClone)
        If oClone IsNot Nothing Then oTradePlan = oClone
        moTradePlan = oTradePlan
        mbCopyLongPlan = bCopyLongPlan
        ' A template's plan comes without a symbol; it is set up for the window's.
        If String.IsNullOrEmpty(moTradePlan.Symbol) AndAlso moDP IsNot Nothing Then
            moTradePlan.Symbol = moDP.Symbol
            moTradePlan.Country = moDP.Country
            moTradePlan.Exchange = moDP.Exchange
            ' TPExchange is set to the same exchange as Exchange.
            moTradePlan.TPExchange = moDP.Exchange
            moTradePlan.SymbolType = moDP.SymbolType
            moTradePlan.Periodicity = moDP.Periodicity
            moTradePlan.Compression = moDP.Compression
        End If

        mbLoading = True
        Try
            ' If() turns a Nothing template name into an empty string for Contains. A template
            ' that is not listed leaves the selection as it was.
            If cmbTemplates.Items.Contains(If(oTradePlan.TradePlanBase, String.Empty)) Then cmbTemplates.SelectedItem = oTradePlan.TradePlanBase
            ' The plan's own account is kept when it is listed. Otherwise the first account is
            ' chosen, but only if no account is selected yet.
            If cmbAccounts.Items.Contains(If(oTradePlan.AccountName, String.Empty)) Then
                cmbAccounts.SelectedItem = oTradePlan.AccountName
            ElseIf cmbAccounts.SelectedIndex < 0 AndAlso cmbAccounts.Items.Count > 0 Then
                cmbAccounts.SelectedIndex = 0
            End If
            ' Both buttons are set explicitly, while mbLoading keeps optLong_CheckedChanged from
            ' reloading the template.
            optLong.Checked = oTradePlan.LongSide
            optShort.Checked = Not oTradePlan.LongSide
            ' The DirectionLocked property reads this lock back from optLong.Enabled.
            optLong.Enabled = Not bDirectionLocked
            optShort.Enabled = Not bDirectionLocked
        Finally
            mbLoading = False
        End Try

        ' A plan that is set up is always shown from its first step and first condition.
        ctlPlanEditor.EditTradePlan(moTradePlan, 0, 0, bReApply, False)
    End Sub

    ''' <summary>
    ''' The plan as set up. The window places no orders outside the plan, so the list is empty.
    ''' </summary>
    Friend Sub GetValues(ByRef oTradePlan As VTBase70.ITradePlan, ByRef colOrders As List(Of VTBase70.ITradePlanOrder))
        ' The window's own plan object is returned, including any changes made in the editor
        ' control.
        oTradePlan = moTradePlan
        colOrders = New List(Of VTBase70.ITradePlanOrder)
    End Sub

    Friend Sub GetCurrentSelections(ByRef nStep As Integer, ByRef nCondition As Integer)
        ' The editor's lock state is read but not handed on.
        Dim bLocked As Boolean
        ctlPlanEditor.GetCurrentSelections(nStep, nCondition, bLocked)
    End Sub

    ''' <summary>
    ''' Shows the plan again (after the owner changed it), keeping the selected step and condition.
    ''' </summary>
    Friend Sub RefreshPlanView()
        Dim nStep As Integer, nCondition As Integer, bLocked As Boolean

        ' A selection of less than 0 is clamped to 0, so the view opens at the first step or
        ' condition.
        ctlPlanEditor.GetCurrentSelections(nStep, nCondition, bLocked)
        ctlPlanEditor.EditTradePlan(moTradePlan, Math.Max(nStep, 0), Math.Max(nCondition, 0), False, False)
    End Sub

    Friend Sub AddTemplate(ByVal oTemplate As VTBase70.ITradePlanTemplate)
        ' A name that is already listed is not added a second time.
        If Not cmbTemplates.Items.Contains(oTemplate.TemplateName) Then cmbTemplates.Items.Add(oTemplate.TemplateName)
    End Sub

    ''' <summary>
    ''' Takes a deleted template off the list. The plan shown stays as it is.
    ''' </summary>
    Friend Sub RemoveTemplate(ByVal nTarget As VTBase70.ITradePlanTemplate.enuTemplateTarget, ByVal sName As String)
        ' Removing the selected name can change SelectedIndex, and mbLoading keeps that change
        ' from loading another template.
        mbLoading = True
        Try
            cmbTemplates.Items.Remove(sName)
        Finally
            mbLoading = False
        End Try
    End Sub

    Friend Function SymbolMatch(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        ' All four parts must match exactly; periodicity and compression are not compared.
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

    Friend ReadOnly Property IsLong() As Boolean
        Get
            ' Reads the button, not the plan. With no template selected, a side change loads
            ' nothing, so this value and the plan's side can differ.
            Return optLong.Checked
        End Get
    End Property

    Friend ReadOnly Property CopyLongPlan() As Boolean
        Get
            Return mbCopyLongPlan
        End Get
    End Property

    Friend ReadOnly Property DirectionLocked() As Boolean
        Get
            ' The two side buttons are always enabled or disabled together, so optLong alone tells
            ' whether the side is locked.
            Return Not optLong.Enabled
        End Get
    End Property

    ''' <summary>
    ''' Saves the editor's grid settings and closes the window without raising OnSessionClosed.
    ''' </summary>
    Friend Sub Shutdown()
        ' A second call returns at once, so the grid settings are saved only once.
        If mbShutdown Then Exit Sub
        mbShutdown = True

        Dim oIni As New VTUtility70.CIni(VTBrokerageUtility70.CDBUtils.BrokerageDBPath, VTBrokerageUtility70.CDBUtils.INITableName)
        ' The editor control saves its grid layout to the brokerage settings.
        ctlPlanEditor.Terminate(oIni)
        oIni.Dispose()
        ' This close finds mbShutdown already True, so FormClosed does not raise OnSessionClosed.
        If Not mbClosing AndAlso Not Me.IsDisposed Then Me.Close()
    End Sub

    ''' <summary>
    ''' Asks the owner for the selected template's plan on the chosen side, at the entry price.
    ''' </summary>
    Private Sub LoadTemplate()
        ' With no template selected, nothing is loaded and the current plan stays.
        If cmbTemplates.SelectedIndex < 0 Then Exit Sub
        RaiseEvent OnLoadTemplate(cmbTemplates.Text, msProfile, optLong.Checked, mdEntryPrice, mbCopyLongPlan)
    End Sub

    ''' <summary>
    ''' The checks run in order: quantity, entry price, then account. The first failure marks its
    ''' control and returns False, so only one error shows at a time. For example, quantity "0" and
    ''' an empty entry price mark only the quantity.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        epValidator.Clear()
        If Not IsNumeric(txtQuantity.Text) OrElse CSng(txtQuantity.Text) <= 0 Then
            epValidator.SetError(txtQuantity, TL("The given quantity is invalid.  Please re-enter."))
            Return False
        End If
        If Not IsNumeric(txtEntryPrice.Text) OrElse CDbl(txtEntryPrice.Text) <= 0 Then
            epValidator.SetError(txtEntryPrice, TL("The given entry price is invalid.  Please re-enter."))
            Return False
        End If
        If cmbAccounts.SelectedIndex < 0 Then
            epValidator.SetError(cmbAccounts, TL("Please select an account."))
            Return False
        End If
        Return True
    End Function

    Private Sub ShowError(ByVal sError As String)
        ' While gbAutoTesting is set, the message is not shown, but the submit still stops.
        If Not VTUtility70.modUtilityMain.gbAutoTesting Then
            MsgBox(sError, MsgBoxStyle.Information, TL("Trade Plan Setup"))
        End If
    End Sub

#End Region

End Class
