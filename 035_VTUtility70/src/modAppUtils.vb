Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' The program's folder, and the timing lines written to the trace.
''' </summary>
Public Module modAppUtils

    ''' <summary>
    ''' The program's folder, without a closing backslash: callers append "\Profiles\",
    ''' "\VisualTrader.otd" and the like. It is the folder of the program's own executable; where
    ''' the process has none (a test host), the folder the application domain was started from.
    ''' </summary>
    Public Function AppPath() As String
        Dim sNativeInfo As String = String.Empty
        Dim oEntry As [Assembly]
        Dim sPath As String

        Try
            oEntry = [Assembly].GetEntryAssembly()
            If oEntry Is Nothing Then
                sPath = AppDomain.CurrentDomain.BaseDirectory
            Else
                sPath = Path.GetDirectoryName(oEntry.Location)
            End If
            AppPath = sPath.TrimEnd("\"c, "/"c)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes sMessage and the seconds gone by since nStartTicks (a Now.Ticks taken when the
    ''' timed work began) as one trace line, e.g. "Optimization took 2.345 seconds".
    ''' </summary>
    Public Sub TraceTiming(ByVal nStartTicks As Long, ByVal sMessage As String)
        Dim sNativeInfo As String = String.Empty
        Dim fSeconds As Double

        Try
            fSeconds = TimeSpan.FromTicks(Now.Ticks - nStartTicks).TotalSeconds
            Trace.WriteLine(sMessage & fSeconds.ToString("0.000") & " seconds")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Module
