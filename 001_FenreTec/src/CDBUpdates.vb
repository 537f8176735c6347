Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' The updates of the options data (goDBUpdates), in each optionable's folder of the data folder,
''' Data\Options\(country)\(symbol): the chain file (symbol).xml that COptionable loads and saves,
''' and (symbol).upd, the history records downloaded since the first history (CDBCD's (symbol).his).
''' </summary>
Public Class CDBUpdates

    Private Const INFO_EXTENSION As String = ".xml"
    Private Const UPDATES_EXTENSION As String = ".upd"

    Private ReadOnly msDataFolder As String

    Public Sub New(ByVal sDataFolder As String)
        msDataFolder = sDataFolder
    End Sub

    Public Function GetHistoryPath(ByVal tSymbol As TypeSymbol) As String
        Return Path.Combine(msDataFolder, "Options", tSymbol.sCountry, tSymbol.sSymbol)
    End Function

    Public Function GetInfoFileName(ByVal tSymbol As TypeSymbol) As String
        Return Path.Combine(GetHistoryPath(tSymbol), tSymbol.sSymbol & INFO_EXTENSION)
    End Function

    Public Function GetHistoryFileName(ByVal tSymbol As TypeSymbol) As String
        Return Path.Combine(GetHistoryPath(tSymbol), tSymbol.sSymbol & UPDATES_EXTENSION)
    End Function

    Public Function HistoryExists(ByVal tSymbol As TypeSymbol) As Boolean
        Return File.Exists(GetHistoryFileName(tSymbol))
    End Function

    ''' <summary>
    ''' The last nMaxRecs updates up to dEndDate; False when there are none. Raises when the file
    ''' cannot be decoded.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxRecs As Integer, ByRef atBar() As TypeBar, ByRef nRecs As Integer) As Boolean
        Return TakeBars(ReadBars(GetHistoryFileName(tSymbol)), dEndDate, nMaxRecs, atBar, nRecs)
    End Function

    ''' <summary>
    ''' Writes the first nCount records of atBar to the updates: in place of a record of the same
    ''' date and beside the others, or in place of all of them when bReplace is True.
    ''' </summary>
    Public Sub UpdateHistory(ByVal tSymbol As TypeSymbol, ByVal atBar() As TypeBar, ByVal nCount As Integer, ByVal bReplace As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim sFile As String = GetHistoryFileName(tSymbol)
        Dim colBars As List(Of TypeBar)

        Try
            If bReplace Then colBars = New List(Of TypeBar) Else colBars = ReadBars(sFile)
            MergeBars(colBars, atBar, nCount)
            WriteBars(sFile, colBars)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
