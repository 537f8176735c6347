Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports VTBase70

''' <summary>
''' The proxy server settings: whether a proxy is used, its host, port and type, and the login
''' and password it asks for.
''' </summary>
Friend Class frmProxySettings
    Inherits Form

    Private ReadOnly chkEnabled As New CheckBox
    Private ReadOnly txtHost As New TextBox
    Private ReadOnly nudPort As New NumericUpDown
    Private ReadOnly cboType As New ComboBox
    Private ReadOnly txtLogin As New TextBox
    Private ReadOnly txtPassword As New TextBox
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button

    Public Sub New()
        ' The three arrays are parallel: index i pairs a label, its caption and its input control.
        ' The loop below lays each pair out as one row.
        Dim alblField() As Label = {New Label, New Label, New Label, New Label, New Label}
        Dim asField() As String = {TL("Host:"), TL("Port:"), TL("Type:"), TL("Login:"), TL("Password:")}
        Dim aoInput() As Control = {txtHost, nudPort, cboType, txtLogin, txtPassword}

        Text = TL("Server Settings")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(320, 240)

        chkEnabled.Name = "chkEnabled"
        chkEnabled.Text = TL("Connect through a proxy server")
        chkEnabled.SetBounds(10, 10, 300, 24)
        txtHost.Name = "txtHost"
        nudPort.Name = "nudPort"
        ' 65535 is the highest TCP port. Minimum keeps its default of 0, so the control's range is
        ' 0 to 65535.
        nudPort.Maximum = 65535
        cboType.Name = "cboType"
        cboType.DropDownStyle = ComboBoxStyle.DropDownList
        ' One item is added for each value from None to FtpOpen, as its text. Initialize and
        ' GetValues match items by that text, not by index.
        For nType As CProxySettings.enuProxyType = CProxySettings.enuProxyType.None To CProxySettings.enuProxyType.FtpOpen
            cboType.Items.Add(CProxySettings.ProxyTypeToString(nType))
        Next nType
        txtLogin.Name = "txtLogin"
        txtPassword.Name = "txtPassword"
        txtPassword.PasswordChar = "*"c
        For nIdx As Integer = 0 To alblField.Length - 1
            alblField(nIdx).Text = asField(nIdx)
            ' Row nIdx puts the label at y = 44 + 30 * nIdx and the input 4 pixels higher. For
            ' example, Port (row 1) has its label at 74 and its box at 70; the Password box sits
            ' at 160, above the buttons at 202.
            alblField(nIdx).SetBounds(10, 44 + nIdx * 30, 70, 20)
            aoInput(nIdx).SetBounds(85, 40 + nIdx * 30, 225, 24)
        Next nIdx

        cmdOK.Name = "cmdOK"
        cmdOK.Text = TL("OK")
        ' OK closes the dialog with no checks of its own. The caller reads the values through
        ' GetValues afterwards.
        cmdOK.DialogResult = DialogResult.OK
        cmdOK.SetBounds(145, 202, 80, 28)
        cmdCancel.Text = TL("Cancel")
        cmdCancel.DialogResult = DialogResult.Cancel
        cmdCancel.SetBounds(230, 202, 80, 28)
        AcceptButton = cmdOK
        CancelButton = cmdCancel

        Controls.Add(chkEnabled)
        Controls.AddRange(alblField)
        Controls.AddRange(aoInput)
        Controls.AddRange(New Control() {cmdOK, cmdCancel})
    End Sub

    Public Sub Initialize(ByVal bProxyEnabled As Boolean, ByVal sProxyHost As String, ByVal nProxyPort As Integer, _
                          ByVal nProxyType As CProxySettings.enuProxyType, ByVal sProxyLogin As String, ByVal sProxyPassword As String)
        chkEnabled.Checked = bProxyEnabled
        txtHost.Text = sProxyHost
        ' NumericUpDown.Value raises ArgumentOutOfRangeException outside Minimum..Maximum, so the
        ' port is clamped first: 70000 becomes 65535 and -1 becomes 0.
        nudPort.Value = Math.Max(nudPort.Minimum, Math.Min(nudPort.Maximum, nProxyPort))
        ' FindStringExact returns -1 when no item has that text; Math.Max turns this into 0, the
        ' first item (None). An item is therefore always selected, which the CStr in GetValues
        ' relies on.
        cboType.SelectedIndex = Math.Max(0, cboType.FindStringExact(CProxySettings.ProxyTypeToString(nProxyType)))
        txtLogin.Text = sProxyLogin
        txtPassword.Text = sProxyPassword
    End Sub

    Public Sub GetValues(ByRef bProxyEnabled As Boolean, ByRef sProxyHost As String, ByRef nProxyPort As Integer, _
                         ByRef nProxyType As CProxySettings.enuProxyType, ByRef sProxyLogin As String, ByRef sProxyPassword As String)
        bProxyEnabled = chkEnabled.Checked
        ' Only the host is trimmed; the login and the password are returned exactly as typed.
        sProxyHost = txtHost.Text.Trim
        nProxyPort = CInt(nudPort.Value)
        nProxyType = CProxySettings.ProxyTypeFromString(CStr(cboType.SelectedItem))
        sProxyLogin = txtLogin.Text
        sProxyPassword = txtPassword.Text
    End Sub

End Class
