' Raises a test error and logs it the way the program's other error handlers do, so the core's
' Test menu can exercise that logging.
Option Strict On
Option Explicit On

Imports VTBase70

''' <summary>
''' The library's entry for the core's Test menu.
''' </summary>
Public Class CExchangeMgrLib

    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Dim sStackTrace As String = String.Empty

        Try
            ' The error number is -1 when bErrorHasBeenSolved is True, else -2; IIf returns
            ' Object, so CInt is needed under Option Strict On.
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CExchangeMgrLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub
End Class
