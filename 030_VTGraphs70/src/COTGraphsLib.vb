Option Strict On
Option Explicit On 

Imports VTBase70
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Registered COM hosts bind to these class and interface GUIDs.
''' </summary>
<ComClass("AABCEFFF-8309-4243-8C4D-7E1A2EBDAFAE", "D10C07D0-F1B0-4789-98A7-C1E8848B719E")> Public Class COTGraphsLib

    ''' <summary>
    ''' Exposes error-handling operations to COM hosts by forwarding each call to modOTError, inside
    ''' a Try whose Catch runs only when modOTError.FilterNativeException returns True.
    ''' GetExceptionPointers is called in that filter, before the Catch block runs. A caught failure
    ''' is logged with its managed stack plus the native stack text, rather than being passed back
    ''' to the host.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)

        Dim sStackTrace As String = String.Empty

        Try
            Call modOTError.InitError(sPath, sLogFileName)
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sStackTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

    ''' <summary>
    ''' If the forwarded call throws and the filter accepts it, nothing is assigned to the function
    ''' name, so the host receives the default False.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean

        Dim sStackTrace As String = String.Empty

        ' When the filter returns False, the exception is not caught here and propagates to the
        ' COM caller.
        Try
            ErrorOccurred = modOTError.ErrorOccurred()
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sStackTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    Public Sub ResetError()

        Dim sStackTrace As String = String.Empty

        Try
            Call modOTError.ResetError()
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sStackTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Dim sStackTrace As String = String.Empty

        ' Err.Raise always throws, so this method exists only to exercise the filter-and-log path
        ' below.
        Try
            ' Raises -1 when marked solved, else -2; Err.Number carries that value into the log.
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "COTGraphsLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sStackTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub
End Class
