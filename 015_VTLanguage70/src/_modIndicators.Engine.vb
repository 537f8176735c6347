Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

Partial Public Module _modIndicators

    Private moSymbolData As COTDPBase
    Private mbVBAFailure As Boolean

    ''' <summary>
    ''' The data package of the symbol the script runs on; the functions without series arguments
    ''' read it. The program sets it before it runs a script.
    ''' </summary>
    Public Property SymbolData() As COTDPBase
        Get
            Return moSymbolData
        End Get
        Set(ByVal Value As COTDPBase)
            moSymbolData = Value
        End Set
    End Property

    ''' <summary>
    ''' Marks the script's run as failed: a function could not compute and gave zeros.
    ''' </summary>
    Public Sub _SetVBAFailure(ByVal bFailure As Boolean)
        mbVBAFailure = bFailure
    End Sub

    ''' <summary>
    ''' The closes of sSymbol on the bars of SymbolData, from the data package of the same
    ''' country, exchange, symbol type and period. A bar takes the close of sSymbol's last bar at or
    ''' before its date, or 0 where sSymbol has none yet; without data for sSymbol every value is 0
    ''' and the run is marked failed.
    ''' </summary>
    Public Function GetClose(ByVal sSymbol As String) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            With SymbolData
                Dim afClose(0 To .NumRec - 1) As Single
                Dim oRefDP As CNSDPBase = .GetDPEx(sSymbol, .Country, .Exchange, .SymbolType, .Periodicity, .Compression)
                If oRefDP Is Nothing Then
                    _SetVBAFailure(True)
                    Return afClose
                End If
                Dim adDate() As Date = .ArrDate
                Dim nRec As Integer
                For i As Integer = 0 To .NumRec - 1
                    nRec = oRefDP.FindRecordByDate(adDate(i))
                    If nRec >= 0 Then afClose(i) = oRefDP.Close(nRec)
                Next
                Return afClose
            End With

        Catch ex As System.Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try
    End Function

    ''' <summary>
    ''' A copy of the array, so that a later change of the caller's array leaves the stored one as
    ''' it was.
    ''' </summary>
    Private Function CopyParamInfo(ByVal atParam() As ParameterInfo) As ParameterInfo()
        If atParam Is Nothing Then Return Nothing
        Return atParam.Clone()
    End Function

End Module
