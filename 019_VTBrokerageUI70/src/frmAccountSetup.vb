Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' Asks for a new account's name, number, starting cash and margin. The name and the number must
''' differ from the client's other accounts'; OK closes the dialog only when they do and the
''' amounts are numbers.
''' </summary>
Public Class frmAccountSetup

    Private masAccountNames() As String
    Private masAccountNumbers() As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Account Setup")
        lblAccountName.Text = TL("Account Name:")
        lblAccountNumber.Text = TL("Account Number:")
        lblCash.Text = TL("Starting Cash:")
        lblMargin.Text = TL("Margin:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' asAccountNames/asAccountNumbers: the accounts there are (Nothing when none). oAccount: the
    ''' account shown at first, Nothing for empty fields. bNewAccount: False keeps the name and
    ''' number as they are.
    ''' </summary>
    Public Sub Initialize(ByVal asAccountNames() As String, ByVal asAccountNumbers() As String, ByVal oAccount As IAccount, ByVal bNewAccount As Boolean)
        masAccountNames = If(asAccountNames, New String() {})
        masAccountNumbers = If(asAccountNumbers, New String() {})
        If Not oAccount Is Nothing Then
            txtAccountName.Text = oAccount.AccountName
            txtAccountNumber.Text = oAccount.AccountNumber
            txtCash.Text = CStr(oAccount.CurrentCash)
            txtMargin.Text = CStr(oAccount.Margin)
        End If
        txtAccountName.Enabled = bNewAccount
        txtAccountNumber.Enabled = bNewAccount
    End Sub

    Public Sub GetValues(ByVal oAccount As IAccount)
        oAccount.AccountName = txtAccountName.Text.Trim
        oAccount.AccountNumber = txtAccountNumber.Text.Trim
        oAccount.CurrentCash = CDbl(txtCash.Text)
        oAccount.Margin = CDbl(txtMargin.Text)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim sError As String = String.Empty

        If txtAccountName.Text.Trim.Length = 0 Then
            sError = TL("Enter an account name.")
        ElseIf txtAccountName.Enabled AndAlso Array.Exists(masAccountNames, Function(s) StrComp(s, txtAccountName.Text.Trim, CompareMethod.Text) = 0) Then
            sError = TL("An account named '%1' exists already.", txtAccountName.Text.Trim)
        ElseIf txtAccountNumber.Enabled AndAlso Array.Exists(masAccountNumbers, Function(s) StrComp(s, txtAccountNumber.Text.Trim, CompareMethod.Text) = 0) Then
            sError = TL("An account numbered '%1' exists already.", txtAccountNumber.Text.Trim)
        ElseIf Not IsNumeric(txtCash.Text) Or Not IsNumeric(txtMargin.Text) Then
            sError = TL("Cash and margin must be numbers.")
        End If

        If sError.Length > 0 Then
            MsgBox(sError, MsgBoxStyle.Exclamation, Me.Text)
        Else
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

End Class
