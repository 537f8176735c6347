Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' The error log shared by every part. InitError names the log file; LogError and Log append to
''' it. FilterNativeException sits in the When filter of the catch-all handlers and decides
''' whether the handler runs: an exception type registered through AddFilterException (with its
''' error number, when one is given) is left to propagate.
''' </summary>
Public Module modOTError

    Private msLogFile As String = String.Empty
    Private mbErrorOccurred As Boolean
    Private mbShowingNotice As Boolean
    Private ReadOnly moFilterExceptions As New Generic.List(Of KeyValuePair(Of String, Integer))
    Private ReadOnly moLock As New Object

    ''' <summary>
    ''' Number used in the filter list when an exception type is filtered whatever its number.
    ''' </summary>
    Private Const ANY_ERROR_NR As Integer = Integer.MinValue

    ''' <summary>
    ''' Seconds that the notice of an error shown to the user stays up.
    ''' </summary>
    Private Const ERROR_NOTICE_TIMEOUT As Short = 10

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        SyncLock moLock
            If Len(sPath) > 0 AndAlso Not Directory.Exists(sPath) Then
                Directory.CreateDirectory(sPath)
            End If
            msLogFile = Path.Combine(sPath, sLogFileName)
            mbErrorOccurred = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes the error to the log. bShowUser also shows the description to the user in a timed
    ''' notice while the program has a window open.
    ''' </summary>
    Public Sub LogError(ByVal ex As Exception, ByVal nNumber As Integer, ByVal sDescription As String, ByVal sStack As String, ByVal bShowUser As Boolean)
        Dim sEntry As String

        sEntry = String.Concat(Now.ToString("yyyy-MM-dd HH:mm:ss"), "  Error ", nNumber.ToString, ": ", sDescription, vbCrLf)
        If Not ex Is Nothing Then
            sEntry = String.Concat(sEntry, "Exception: ", ex.GetType.FullName, ": ", ex.Message, vbCrLf)
        End If
        sEntry = String.Concat(sEntry, "Stack:", vbCrLf, sStack, vbCrLf, New String("-"c, 80), vbCrLf)

        SyncLock moLock
            mbErrorOccurred = True
        End SyncLock
        WriteToLog(sEntry)

        ' A notice that fails logs with bShowUser too: it shows no second notice.
        If bShowUser AndAlso Application.OpenForms.Count > 0 AndAlso Not mbShowingNotice Then
            mbShowingNotice = True
            Try
                Using oNotice As New frmMsgBox
                    oNotice.Activate_Form(Application.ProductName, TL("Error %1: %2", nNumber, sDescription), ERROR_NOTICE_TIMEOUT)
                End Using
            Finally
                mbShowingNotice = False
            End Try
        End If
    End Sub

    Public Sub LogError(ByVal ex As Exception, ByVal nNumber As Integer, ByVal sDescription As String, ByVal bShowUser As Boolean)
        LogError(ex, nNumber, sDescription, ExceptionStack(ex), bShowUser)
    End Sub

    Public Sub LogError(ByVal ex As Exception, ByVal nNumber As Integer, ByVal sDescription As String, ByVal sStack As String)
        LogError(ex, nNumber, sDescription, sStack, False)
    End Sub

    Private Function ExceptionStack(ByVal ex As Exception) As String
        If ex Is Nothing Then
            Return String.Empty
        End If
        Return ex.StackTrace
    End Function

    ''' <summary>
    ''' Used in Catch ... When, where Err already holds the exception being filtered. Fills sInfo
    ''' with what is known of it and returns True, unless its type is in the filter list.
    ''' </summary>
    Public Function FilterNativeException(ByVal pExceptionPointers As IntPtr, ByRef sInfo As String) As Boolean
        Dim ex As Exception = Err.GetException()
        Dim nNumber As Integer = Err.Number

        If Not ex Is Nothing Then
            SyncLock moLock
                For Each oFilter As KeyValuePair(Of String, Integer) In moFilterExceptions
                    If (String.Equals(oFilter.Key, ex.GetType.FullName, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(oFilter.Key, ex.GetType.Name, StringComparison.OrdinalIgnoreCase)) _
                       AndAlso (oFilter.Value = ANY_ERROR_NR OrElse oFilter.Value = nNumber) Then
                        Return False
                    End If
                Next
            End SyncLock
        End If

        sInfo = String.Concat(sInfo, "Exception pointers: 0x", pExceptionPointers.ToString("X"))
        If Not ex Is Nothing Then
            sInfo = String.Concat(sInfo, vbCrLf, "Type: ", ex.GetType.FullName, vbCrLf, "HResult: 0x", Hex(ex.HResult), vbCrLf, "Source: ", ex.Source)
            If Not ex.InnerException Is Nothing Then
                sInfo = String.Concat(sInfo, vbCrLf, "Inner: ", ex.InnerException.GetType.FullName, ": ", ex.InnerException.Message)
            End If
        End If
        Return True
    End Function

    Public Function ErrorOccurred() As Boolean
        SyncLock moLock
            Return mbErrorOccurred
        End SyncLock
    End Function

    Public Sub ResetError()
        SyncLock moLock
            mbErrorOccurred = False
        End SyncLock
    End Sub

    Public Sub AddFilterException(ByVal sTypeName As String)
        AddFilterException(sTypeName, ANY_ERROR_NR)
    End Sub

    Public Sub AddFilterException(ByVal sTypeName As String, ByVal nErrorNr As Integer)
        SyncLock moLock
            moFilterExceptions.Add(New KeyValuePair(Of String, Integer)(sTypeName, nErrorNr))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Writes one line to the log; sFormat takes {0}, {1}, ... when arguments are given.
    ''' </summary>
    Public Sub Log(ByVal sFormat As String, ByVal ParamArray aoArgs() As Object)
        Dim sText As String = sFormat
        If Not aoArgs Is Nothing AndAlso aoArgs.Length > 0 Then
            sText = String.Format(sFormat, aoArgs)
        End If
        WriteToLog(String.Concat(Now.ToString("yyyy-MM-dd HH:mm:ss"), "  ", sText, vbCrLf))
    End Sub

    ''' <summary>
    ''' Level of a message written with ADDMESSAGE.
    ''' </summary>
    Public Const INFORMATIONAL As Integer = 0

    ''' <summary>
    ''' Writes a message of the given level to the log.
    ''' </summary>
    Public Sub ADDMESSAGE(ByVal sMessage As String, ByVal nLevel As Integer)
        Log("[{0}] {1}", nLevel, sMessage)
    End Sub

    Private Sub WriteToLog(ByVal sText As String)
        SyncLock moLock
            If Len(msLogFile) = 0 Then
                Trace.Write(sText)
                Exit Sub
            End If
            File.AppendAllText(msLogFile, sText)
        End SyncLock
    End Sub

End Module
