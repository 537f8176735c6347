Option Strict On
Option Explicit On

''' <summary>
''' A technical formula compiled by the VBA script host, named by its module (a symbol list's
''' ListFileName and rule number). The host is not part of this program, so no module is loaded
''' and nothing is run through the formula.
''' </summary>
Public Class CVBATechnicalFormula
    Implements IDisposable

    Public Sub New(ByVal sModuleName As String)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
