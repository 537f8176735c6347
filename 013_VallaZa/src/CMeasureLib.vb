Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The measurement library as a whole, for the core's Test > Error handling.
''' </summary>
<ComClass(CMeasureLibClassId, CMeasureLibInterfaceId)> _
Public Class CMeasureLib

    ''' <summary>
    ''' For the core's Test > Error handling: raises an error in the library and logs it.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Dim sStackTrace As String = String.Empty

        Try
            ' Raises -1 when marked solved, else -2; Err.Number carries that value into the log.
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CMeasureLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

End Class
