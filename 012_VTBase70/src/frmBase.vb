Option Strict On
Option Explicit On

''' <summary>
''' The base of the program's forms: a form makes the controls its designer leaves out in
''' InitializeNSComponents and puts its texts into the user's language in TranslateForm, both run
''' when the form loads, before its own Load handlers.
''' </summary>
Public Class frmBase
    Inherits Form

    Protected Overridable Sub InitializeNSComponents()
    End Sub

    Protected Overridable Sub TranslateForm()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        InitializeNSComponents()
        TranslateForm()
        MyBase.OnLoad(e)
    End Sub

End Class
