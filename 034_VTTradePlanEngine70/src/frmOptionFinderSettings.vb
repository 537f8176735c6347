' A modal dialog for editing option finder search settings. Initialize fills the loss-unit list,
' then SetValues copies a COptionFinderSettings object into the controls. Save or the Enter key
' runs ValidateInput; on success the dialog closes with DialogResult OK, otherwise the first error
' message is shown and the dialog stays open. Cancel closes it with DialogResult Cancel. GetValues
' copies the controls back into a settings object.
Imports VTBase70.modLocalize
Imports VTBase70.modOTError
Imports enuOffsetUnit = VTBase70.IOrder.enuOffsetUnit


Friend Class frmOptionFinderSettings
    Inherits VTBase70.frmBase

    ''' <summary>
    ''' This is the upper bound for both the loss amount and the commissions, and values must be
    ''' strictly below it, so 9999.5 passes and 10000 fails.
    ''' </summary>
    Private Const MAX_PROFIT_LOSS = 10000
    Private Const TIME_WIDTH_MAX = 500
    
    ''' <summary>
    ''' On a failed validation the dialog stays open so the user can correct the field named in the
    ''' message.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click


        'Declare local constants and variables
        Dim sProc As String = ""
        Dim sError As String

        Try

            'Validate input
            If ValidateInput(sError) = True Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Finder Filter Validation"))
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)
            ' sProc is passed to the exception filter and then appended to the logged stack trace.
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, True)
        End Try


    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click


        'Declare local constants and variables
        Dim sProc As String = ""

        Try

            ' Setting DialogResult before Close lets the code that opened the dialog see that the
            ' user cancelled.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

            Me.Close()


        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, True)
        End Try


    End Sub

    ''' <summary>
    ''' Enter follows the same validate-then-close path as the Save button.
    ''' </summary>
    Private Sub frmOptionFinderFilters_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown


        'Declare local constants and variables
        Dim sProc As String = ""
        Dim sError As String

        Try

            Select Case e.KeyCode

                Case Keys.Enter

                    'Validate input
                    If ValidateInput(sError) = True Then
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Finder Filter Validation"))
                    End If

            End Select

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProc)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProc, True)
        End Try
    End Sub

    ''' <summary>
    ''' The button captions keep their ampersands so that Alt+C and Alt+S still work as shortcut
    ''' keys after translation.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        Me.Text = TL("Option Finder Settings") ' this is not a direct caption of control, thus inline localization is used



        fraSearchSettings.Text = TL("Search Settings")
        fraTradeSettings.Text = TL("Search Trade Settings")
        chkAllowExpiration.Text = TL("Allow Expiration within Target Range")
        cmdCancel.Text = TL("&Cancel")
        cmdSave.Text = TL("&Save")
        ttMain.SetToolTip(cmdCancel, TL("Cancel the changes made to Option Finder Settings."))
        ttMain.SetToolTip(cmdSave, TL("Save changes made to Option Finder Settings."))
    End Sub

    ''' <summary>
    ''' This must run before SetValues, because SetValues selects a loss-unit index that only exists
    ''' once the list is filled.
    ''' </summary>
    Friend Sub Initialize()
        Dim oOffsetUnit As enuOffsetUnit

        ' The combo box index n holds the nth unit counted from enuOffsetUnitNone, and LossUnit is
        ' stored and restored as that index.
        For oOffsetUnit = enuOffsetUnit.enuOffsetUnitNone To enuOffsetUnit.enuOffsetVirtualLevel

            cmbLossUnits.Items.Add(VTBrokerageUtility70.COrderUtils.OffsetUnitToString(oOffsetUnit))

        Next

        cmbLossUnits.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' Each radio pair is set from one Boolean and its negation, so exactly one option in each pair
    ''' is checked.
    ''' </summary>
    Friend Sub SetValues(ByVal oSettings As VTTradePlanEngine70.COptionFinderSettings)

        optSearchAll.Checked = oSettings.RunAllPlans
        optSearchAuto.Checked = Not oSettings.RunAllPlans

        chkAllowCrossATM.Checked = oSettings.AllowCrossATM
        chkAllowExpiration.Checked = oSettings.AllowExpiration

        optRiskFixedLoss.Checked = oSettings.RiskFixedLoss
        optRiskPosition.Checked = Not oSettings.RiskFixedLoss

        txtExpMaxOffset.Text = oSettings.ExpMaxOffset.ToString
        txtExpMinOffset.Text = oSettings.ExpMinOffset.ToString

        txtCommissions.Text = oSettings.Commissions.ToString
        txtLossAmount.Text = oSettings.LossAmount.ToString
        cmbLossUnits.SelectedIndex = oSettings.LossUnit

        txtStrikeMaxOffset.Text = oSettings.StrikeMaxOffset.ToString
        txtStrikeMinOffset.Text = oSettings.StrikeMinOffset.ToString

    End Sub
    ''' <summary>
    ''' Only one option of each radio pair is stored, and the other option is implied by False.
    ''' </summary>
    Friend Sub GetValues(ByVal oSettings As VTTradePlanEngine70.COptionFinderSettings)


        oSettings.RunAllPlans = optSearchAll.Checked

        oSettings.AllowCrossATM = chkAllowCrossATM.Checked
        oSettings.AllowExpiration = chkAllowExpiration.Checked

        oSettings.RiskFixedLoss = optRiskFixedLoss.Checked

        ' The text is assigned as it stands and converted by Visual Basic's implicit conversion to
        ' the property's type, so these assignments depend on ValidateInput having accepted the
        ' text first.
        oSettings.ExpMaxOffset = txtExpMaxOffset.Text
        oSettings.ExpMinOffset = txtExpMinOffset.Text

        oSettings.Commissions = txtCommissions.Text
        oSettings.LossAmount = txtLossAmount.Text
        oSettings.LossUnit = cmbLossUnits.SelectedIndex

        oSettings.StrikeMaxOffset = txtStrikeMaxOffset.Text
        oSettings.StrikeMinOffset = txtStrikeMinOffset.Text


    End Sub

    
    
    ''' <summary>
    ''' The checks run in a fixed order: expiration offsets, loss amount, commissions, then strike
    ''' offsets. The first failure puts its message in sError and returns False.
    ''' </summary>
    Private Function ValidateInput(ByRef sError As String) As Boolean
        'Validate all the textboxes and ensure that inputs are valid and within bounds
        Dim dblVal As Double
        Dim sngVal As Single
        Dim intVal As Integer

        'Validate Offset Values

        If Integer.TryParse(txtExpMaxOffset.Text, intVal) = False Then
            sError = TL("The Expiration Offset Maximum Value is incorrect.  Please re-enter.")
            Return False
        End If

        If Integer.TryParse(txtExpMinOffset.Text, intVal) = False Then
            sError = TL("The Expiration Offset Minimum Value is incorrect.  Please re-enter.")
            Return False
        End If


        'Validate Loss Amount
        If (Double.TryParse(txtLossAmount.Text, dblVal) = False) OrElse (txtLossAmount.Text >= MAX_PROFIT_LOSS) Then
            sError = TL("The Loss Amount Value is incorrect.  Please re-enter.")
            Return False
        End If


        'Validate Commissions
        If (Single.TryParse(txtCommissions.Text, sngVal) = False) OrElse (CSng(txtCommissions.Text) >= MAX_PROFIT_LOSS) Then
            sError = TL("The Commissions Amount is incorrect.  Please re-enter.")

            Return False
        End If
                
        'Validate Strike Offsets
        If Integer.TryParse(txtStrikeMaxOffset.Text, intVal) = False Then
            sError = TL("The Strike Offset Maximum Value is incorrect.  Please re-enter.")
            Return False
        End If

        If Integer.TryParse(txtStrikeMinOffset.Text, intVal) = False Then
            sError = TL("The Strike Offset Minimum Value is incorrect.  Please re-enter.")
            Return False
        End If

        Return True
    End Function

End Class
