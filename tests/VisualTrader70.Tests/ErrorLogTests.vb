Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase70
Imports Xunit

''' <summary>
''' Tests for modOTError: one logs an error from inside an exception filter and reads it back from
''' the log file, the other checks that a registered exception type gets past the filter uncaught.
''' </summary>
Public Class ErrorLogTests

    <Fact>
    Public Sub LoggedErrorLandsInTheLogFileWithNumberDescriptionAndStack()
        ' A new directory named by a GUID under the temp path, so the log read below holds only
        ' what this test wrote.
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim sInfo As String = String.Empty

        modOTError.InitError(sDir, "Test.log")
        Try
            Throw New InvalidOperationException("broken bar")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sInfo)
            modOTError.LogError(ex, 91, "Object variable not set", ex.StackTrace & vbCrLf & sInfo, False)
        End Try

        Dim sLog As String = File.ReadAllText(Path.Combine(sDir, "Test.log"))
        Assert.Contains("Error 91: Object variable not set", sLog)
        Assert.Contains(NameOf(LoggedErrorLandsInTheLogFileWithNumberDescriptionAndStack), sLog)
        Assert.Contains("System.InvalidOperationException", sLog)
        ' Logging must also set the flag that ErrorOccurred reports.
        Assert.True(modOTError.ErrorOccurred())
    End Sub

    <Fact>
    Public Sub FilteredExceptionTypePassesTheHandlerBy()
        Dim sInfo As String = String.Empty

        ' With TimeoutException's full name registered, the filter returns False for that type, so
        ' the empty Catch is skipped and the exception reaches Assert.Throws.
        modOTError.AddFilterException(GetType(TimeoutException).FullName)
        Assert.Throws(Of TimeoutException)(
            Sub()
                Try
                    Throw New TimeoutException()
                Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sInfo)
                End Try
            End Sub)
    End Sub

End Class
