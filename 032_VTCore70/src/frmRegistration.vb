Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports VTBase70

''' <summary>
''' Help > Registration: the user's login (user ID and password, which the brokerage services
''' read) and the registration codes to check, under the program's registration state.
''' </summary>
Public Class frmRegistration
    Inherits Form

    Private ReadOnly txtUserID As New TextBox
    Private ReadOnly txtPassword As New TextBox With {.UseSystemPasswordChar = True}
    Private ReadOnly txtRegCodes As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical}
    Private ReadOnly cmdOK As New Button With {.DialogResult = DialogResult.OK}
    Private ReadOnly cmdCancel As New Button With {.DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' The window shows the stored login and whether the program is registered.
    ''' </summary>
    Public Sub New(ByVal sUserID As String, ByVal sPassword As String, ByVal bRegistered As Boolean)
        Text = TL("Registration")
        ClientSize = New Size(340, 260)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Controls.Add(New Label With {.Text = If(bRegistered, TL("VisualTrader is registered."), TL("VisualTrader is not registered.")), .Bounds = New Rectangle(10, 10, 320, 20)})
        AddRow(TL("User ID"), txtUserID, 35)
        AddRow(TL("Password"), txtPassword, 60)
        AddRow(TL("Registration codes"), txtRegCodes, 85)
        txtRegCodes.Height = 120
        txtUserID.Text = sUserID
        txtPassword.Text = sPassword
        cmdOK.Text = TL("OK")
        cmdOK.Bounds = New Rectangle(170, 225, 75, 25)
        cmdCancel.Text = TL("Cancel")
        cmdCancel.Bounds = New Rectangle(255, 225, 75, 25)
        Controls.AddRange(New Control() {cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    Private Sub AddRow(ByVal sLabel As String, ByVal txtBox As TextBox, ByVal nTop As Integer)
        Controls.Add(New Label With {.Text = sLabel, .Bounds = New Rectangle(10, nTop + 3, 120, 20)})
        txtBox.Bounds = New Rectangle(130, nTop, 200, 20)
        Controls.Add(txtBox)
    End Sub

    Public ReadOnly Property UserID() As String
        Get
            Return Trim(txtUserID.Text)
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return txtPassword.Text
        End Get
    End Property

    ''' <summary>
    ''' The codes entered, one a line; blank lines are left out.
    ''' </summary>
    Public ReadOnly Property RegCodes() As String()
        Get
            Return txtRegCodes.Lines.Select(Function(s) Trim(s)).Where(Function(s) s.Length > 0).ToArray()
        End Get
    End Property

End Class
