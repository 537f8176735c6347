Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' The brokerage's log lines, written through modOTError.Log, with a limit on how often the same
''' line is repeated.
''' </summary>
Public NotInheritable Class CLogUtils

    ''' <summary>
    ''' How often one and the same message may be written.
    ''' </summary>
    Public Enum enuLogFrequency
        ''' <summary>Every time it is logged.</summary>
        EveryTime
        ''' <summary>At most once an hour.</summary>
        OncePerHour
        ''' <summary>At most once a day.</summary>
        OnceADay
        ''' <summary>Once only, while the program runs.</summary>
        Infinite
    End Enum

    Private Shared ReadOnly mcolLastLogged As New Dictionary(Of String, Date)

    ''' <summary>
    ''' Writes sMessage to the log unless the same message was written within the interval that
    ''' nFrequency allows.
    ''' </summary>
    Public Shared Sub LogIt(ByVal sMessage As String, ByVal nFrequency As enuLogFrequency)
        Dim sNativeInfo As String = String.Empty
        Dim dLast As Date

        Try
            SyncLock mcolLastLogged
                If nFrequency <> enuLogFrequency.EveryTime AndAlso mcolLastLogged.TryGetValue(sMessage, dLast) Then
                    Select Case nFrequency
                        Case enuLogFrequency.OncePerHour
                            If Now < dLast.AddHours(1) Then Exit Sub
                        Case enuLogFrequency.OnceADay
                            If Now < dLast.AddDays(1) Then Exit Sub
                        Case Else
                            Exit Sub
                    End Select
                End If
                mcolLastLogged(sMessage) = Now
            End SyncLock
            modOTError.Log("{0}", sMessage)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
