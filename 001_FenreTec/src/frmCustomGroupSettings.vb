Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The symbol and the name of a new custom group. OK closes the dialog only for a symbol that
''' can be a file name and a name, neither of them used by another group of the manager.
''' </summary>
Public Class frmCustomGroupSettings
    Inherits Form

    Private ReadOnly txtSymbol As New TextBox
    Private ReadOnly txtName As New TextBox
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button
    ''' <summary>
    ''' Set only by Initialize, and cmdOK_Click reads it once the symbol and name checks pass, so
    ''' Initialize must come before OK can succeed; with an empty or bad symbol or an empty name,
    ''' the manager is never touched.
    ''' </summary>
    Private moManager As CCustomGroupManager

    Public Sub New()
        Dim lblSymbol As New Label
        Dim lblName As New Label

        Text = TL("Custom Group")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(320, 120)

        lblSymbol.Text = TL("Symbol:")
        lblSymbol.SetBounds(10, 14, 70, 20)
        txtSymbol.Name = "txtSymbol"
        ' Typed letters turn upper case, so GroupSymbol and the manager's GroupExists check both
        ' see the upper-case symbol.
        txtSymbol.CharacterCasing = CharacterCasing.Upper
        txtSymbol.SetBounds(85, 10, 225, 24)
        lblName.Text = TL("Name:")
        lblName.SetBounds(10, 48, 70, 20)
        txtName.Name = "txtName"
        txtName.SetBounds(85, 44, 225, 24)

        cmdOK.Name = "cmdOK"
        cmdOK.Text = TL("OK")
        cmdOK.SetBounds(145, 82, 80, 28)
        ' Unlike Cancel, OK has no DialogResult of its own: the click handler sets it only when
        ' every check passes, so a failed check leaves the dialog open. Enter runs the same
        ' handler through AcceptButton.
        AddHandler cmdOK.Click, AddressOf cmdOK_Click
        cmdCancel.Text = TL("Cancel")
        cmdCancel.DialogResult = DialogResult.Cancel
        cmdCancel.SetBounds(230, 82, 80, 28)
        AcceptButton = cmdOK
        CancelButton = cmdCancel

        Controls.AddRange(New Control() {lblSymbol, txtSymbol, lblName, txtName, cmdOK, cmdCancel})
    End Sub

    ''' <summary>
    ''' oManager holds the groups whose symbols and names the new group may not take.
    ''' </summary>
    Public Sub Initialize(ByVal oManager As CCustomGroupManager)
        moManager = oManager
    End Sub

    Public ReadOnly Property GroupSymbol() As String
        Get
            ' Both properties trim, so the checks and the caller see the same text, e.g. "  abc "
            ' typed becomes "ABC".
            Return txtSymbol.Text.Trim
        End Get
    End Property

    Public ReadOnly Property GroupName() As String
        Get
            Return txtName.Text.Trim
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sMessage As String = String.Empty

        ' Only the first failing check gives the message, in this order. For example, "A/B" fails
        ' here because '/' is among the characters Path.GetInvalidFileNameChars returns, and its
        ' name is never checked.
        If GroupSymbol.Length = 0 OrElse GroupSymbol.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then
            sMessage = TL("Enter a symbol that can be a file name.")
        ElseIf GroupName.Length = 0 Then
            sMessage = TL("Enter a name.")
        ElseIf moManager.GroupExists(GroupSymbol) Then
            sMessage = TL("There is a group %1 already.", GroupSymbol)
        ElseIf moManager.GroupNameExists(GroupName) Then
            sMessage = TL("There is a group named %1 already.", GroupName)
        End If

        If sMessage.Length > 0 Then
            ' The message is logged even under auto testing, where no message box is shown, so
            ' that a test run is not blocked waiting for a click.
            modOTError.Log("Custom Group: {0}", sMessage)
            If Not gbAutoTesting Then MsgBox(sMessage, MsgBoxStyle.Exclamation, Text)
            Exit Sub
        End If
        ' Setting DialogResult on a modal form closes it. The caller then reads GroupSymbol and
        ' GroupName.
        DialogResult = DialogResult.OK
    End Sub

End Class
