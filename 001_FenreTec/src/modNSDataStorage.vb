Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' The optionables' histories: files of TypeBar records, oldest first, each the date
''' (Date.ToBinary, 8 bytes) and the quote's optionable statistics (TypeQuote.ToBinary of
''' enuOptionableStats: the interest rate and the IV parameters of calls and puts). A history is
''' the first one downloaded (goDBCD) with the updates since (goDBUpdates) over it, and is kept in
''' memory, per symbol, once loaded.
''' </summary>
Public Module modNSDataStorage

    ''' <summary>
    ''' The kinds of file of an optionable's folder.
    ''' </summary>
    Public Enum enuFileType
        enuHistory
        enuInfo
    End Enum

    Private ReadOnly mcolCache As New Dictionary(Of String, List(Of TypeBar))(StringComparer.OrdinalIgnoreCase)

    Private Function CacheKey(ByVal tSymbol As TypeSymbol) As String
        Return tSymbol.sCountry & vbTab & tSymbol.sExchange & vbTab & tSymbol.sSymbol
    End Function

    ''' <summary>
    ''' The last nMaxRecs records of the symbol's history up to dEndDate, from memory or else from
    ''' its files; False when there are none.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxRecs As Integer, ByRef atBar() As TypeBar, ByRef nRecs As Integer) As Boolean
        Dim colBars As List(Of TypeBar)
        Dim atUpdates() As TypeBar = Nothing

        If LoadCachedHistory(tSymbol, dEndDate, nMaxRecs, atBar, nRecs) Then Return True

        colBars = ReadBars(goDBCD.GetHistoryFileName(tSymbol))
        If goDBUpdates.LoadHistory(tSymbol, Date.MaxValue, Integer.MaxValue, atUpdates, nRecs) Then MergeBars(colBars, atUpdates, nRecs)
        If colBars.Count = 0 Then Return False

        mcolCache(CacheKey(tSymbol)) = colBars
        Return TakeBars(colBars, dEndDate, nMaxRecs, atBar, nRecs)
    End Function

    ''' <summary>
    ''' As LoadHistory, from memory only: False when the symbol's history is not loaded.
    ''' </summary>
    Public Function LoadCachedHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxRecs As Integer, ByRef atBar() As TypeBar, ByRef nRecs As Integer) As Boolean
        Dim colBars As List(Of TypeBar) = Nothing

        If Not mcolCache.TryGetValue(CacheKey(tSymbol), colBars) Then Return False
        Return TakeBars(colBars, dEndDate, nMaxRecs, atBar, nRecs)
    End Function

    ''' <summary>
    ''' Writes the first nCount records of atBar as the symbol's first history (goDBCD's file), over
    ''' what it holds when bReplace is True, else beside it.
    ''' </summary>
    Public Sub SaveNewHistory(ByVal tSymbol As TypeSymbol, ByVal atBar() As TypeBar, ByVal nCount As Integer, ByVal bReplace As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim sFile As String = goDBCD.GetHistoryFileName(tSymbol)
        Dim colBars As List(Of TypeBar)

        Try
            If bReplace Then colBars = New List(Of TypeBar) Else colBars = ReadBars(sFile)
            MergeBars(colBars, atBar, nCount)
            WriteBars(sFile, colBars)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adds to the symbol's history in memory, if it is loaded, the records of atBar after its last.
    ''' </summary>
    Public Sub UpdateCachedQuotes(ByVal tSymbol As TypeSymbol, ByVal atBar() As TypeBar, ByVal nCount As Integer)
        Dim colBars As List(Of TypeBar) = Nothing

        If Not mcolCache.TryGetValue(CacheKey(tSymbol), colBars) Then Exit Sub
        For i As Integer = 0 To nCount - 1
            If colBars.Count = 0 OrElse atBar(i).dDate > colBars(colBars.Count - 1).dDate Then colBars.Add(atBar(i))
        Next i
    End Sub

    ''' <summary>
    ''' Corrects the symbol's history in memory, if it is loaded: each record of atBar replaces the
    ''' one of its date. bDropCache drops the history from memory instead, so that the next load
    ''' reads the files.
    ''' </summary>
    Public Sub UpdateCachedCorrections(ByVal tSymbol As TypeSymbol, ByVal bDropCache As Boolean, ByVal atBar() As TypeBar, ByVal nCount As Integer)
        Dim colBars As List(Of TypeBar) = Nothing
        Dim nIndex As Integer

        If Not mcolCache.TryGetValue(CacheKey(tSymbol), colBars) Then Exit Sub
        If bDropCache Then
            mcolCache.Remove(CacheKey(tSymbol))
            Exit Sub
        End If
        For i As Integer = 0 To nCount - 1
            nIndex = colBars.BinarySearch(atBar(i))
            If nIndex >= 0 Then colBars(nIndex) = atBar(i)
        Next i
    End Sub

    ''' <summary>
    ''' The records of a history file, oldest first; none when there is no file. Raises when the
    ''' file is not whole records.
    ''' </summary>
    Friend Function ReadBars(ByVal sFile As String) As List(Of TypeBar)
        Dim colBars As New List(Of TypeBar)
        Dim nSize As Integer = 8 + TypeQuote.Size(enuPriceType.enuOptionableStats)
        Dim tBar As TypeBar

        If Not File.Exists(sFile) Then Return colBars
        Using oBin As New BinaryReader(File.OpenRead(sFile))
            If oBin.BaseStream.Length Mod nSize <> 0 Then Throw New InvalidDataException("Not a history file: " & sFile)
            Do While oBin.BaseStream.Position < oBin.BaseStream.Length
                tBar.dDate = Date.FromBinary(oBin.ReadInt64())
                tBar.tQuote.FromBinary(oBin, enuPriceType.enuOptionableStats)
                colBars.Add(tBar)
            Loop
        End Using
        Return colBars
    End Function

    Friend Sub WriteBars(ByVal sFile As String, ByVal colBars As List(Of TypeBar))
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        Using oBin As New BinaryWriter(File.Create(sFile))
            For Each tBar As TypeBar In colBars
                oBin.Write(tBar.dDate.ToBinary())
                tBar.tQuote.ToBinary(oBin, enuPriceType.enuOptionableStats)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Puts the first nCount records of atBar into colBars (in date order): each in place of the
    ''' record of its date, or beside the others.
    ''' </summary>
    Friend Sub MergeBars(ByVal colBars As List(Of TypeBar), ByVal atBar() As TypeBar, ByVal nCount As Integer)
        Dim nIndex As Integer

        For i As Integer = 0 To nCount - 1
            nIndex = colBars.BinarySearch(atBar(i))
            If nIndex >= 0 Then colBars(nIndex) = atBar(i) Else colBars.Insert(Not nIndex, atBar(i))
        Next i
    End Sub

    ''' <summary>
    ''' The last nMaxRecs records of colBars dated up to dEndDate; False when there are none.
    ''' </summary>
    Friend Function TakeBars(ByVal colBars As List(Of TypeBar), ByVal dEndDate As Date, ByVal nMaxRecs As Integer, ByRef atBar() As TypeBar, ByRef nRecs As Integer) As Boolean
        Dim nEnd As Integer = colBars.FindLastIndex(Function(tBar) tBar.dDate <= dEndDate) + 1

        nRecs = Math.Min(nMaxRecs, nEnd)
        If nRecs <= 0 Then Return False
        atBar = colBars.GetRange(nEnd - nRecs, nRecs).ToArray()
        Return True
    End Function

End Module
