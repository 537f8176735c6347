Option Strict On
Option Explicit On

''' <summary>
''' An error that a routine passes up to its caller with the error that caused it.
''' </summary>
Public Class CException
    Inherits CExceptionBase

    Public Sub New(ByVal sMessage As String)
        MyBase.New(sMessage, Nothing)
    End Sub

    Public Sub New(ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
    End Sub

End Class
