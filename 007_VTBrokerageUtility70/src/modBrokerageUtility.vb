Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modGlobals
Imports VTBase70.modTimeZoneUtils
Imports VTUtility70.modOptionsUtils

Public Module modBrokerageUtility

    ''' <summary>
    ''' Shared counter behind GetConnectionHandle. It starts at 0 and is changed only through
    ''' Interlocked.Increment, so calls from several threads don't lose updates.
    ''' </summary>
    Private mnConnectionHandle As Integer
    ''' <summary>
    ''' A time-only Date literal, so its date part is that of Date's default value and its time is
    ''' noon. This keeps it distinct from the default Date, which is midnight.
    ''' </summary>
    Friend Const INVALID_DATE As Date = #12:00:00 PM#


    ''' <summary>
    ''' Forwards to modOTError.InitError. The When filter runs before the stack unwinds, which is
    ''' why Marshal.GetExceptionPointers can still reach the native exception there. If the filter
    ''' returns False, the exception is not caught here and passes to the caller.
    ''' </summary>
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        Const METHOD_NAME As String = NAMESPACE_NAME & ".InitError"
        Const WHERE_AM_I As String = "modBrokerageUtility : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            modOTError.InitError(sPath, sLogFileName)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            ' Logs the managed stack followed by whatever native text sNative holds after the
            ' filter. The exception is then swallowed, so the caller gets no signal beyond the
            ' log.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns modOTError's error flag. If that call throws and the filter accepts the exception,
    ''' the function ends with its default return value, False.
    ''' </summary>
    Public Function ErrorOccurred() As Boolean
        Const METHOD_NAME As String = NAMESPACE_NAME & ".ErrorOccurred"
        Const WHERE_AM_I As String = "modBrokerageUtility : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            ErrorOccurred = modOTError.ErrorOccurred()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    Public Sub ResetError()
        Const METHOD_NAME As String = NAMESPACE_NAME & ".ResetError"
        Const WHERE_AM_I As String = "modBrokerageUtility : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            modOTError.ResetError()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        Const METHOD_NAME As String = NAMESPACE_NAME & ".AddFilterException"
        Const WHERE_AM_I As String = "modBrokerageUtility : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            modOTError.AddFilterException(sExceptionTypeName)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the overload above, except that an error number is passed to modOTError along with
    ''' the exception type name.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Const METHOD_NAME As String = NAMESPACE_NAME & ".AddFilterException"
        Const WHERE_AM_I As String = "modBrokerageUtility : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each call returns the next value of one module-wide sequence (1, 2, 3 and so on), with no
    ''' duplicates across threads because the increment and read are a single atomic step. Past
    ''' Integer.MaxValue, Interlocked.Increment wraps to Integer.MinValue instead of throwing.
    ''' </summary>
    Friend Function GetConnectionHandle() As Integer
        GetConnectionHandle = Threading.Interlocked.Increment(mnConnectionHandle)
    End Function

End Module
