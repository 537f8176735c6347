Option Strict On
Option Explicit On

''' <summary>
''' The base of the program's forms: a form puts its texts into the user's language in
''' TranslateForm, which runs when the form loads, before its own Load handlers.
''' </summary>
Public Class frmBase
    Inherits Form

    Protected Overridable Sub TranslateForm()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        TranslateForm()
        MyBase.OnLoad(e)
    End Sub

End Class
