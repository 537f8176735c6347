Option Strict On
Option Explicit On

''' <summary>
''' The base of the program's user controls: a control puts its texts into the user's language in
''' TranslateForm, which runs when the control loads, before its own Load handlers.
''' </summary>
Public Class ctlBase
    Inherits UserControl

    Protected Overridable Sub TranslateForm()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        TranslateForm()
        MyBase.OnLoad(e)
    End Sub

End Class
