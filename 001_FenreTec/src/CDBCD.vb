Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports VTUtility70

''' <summary>
''' The store of the program's data folder (goDBCD): a symbols database a country,
''' Data\Database\Symbols_(country).otd, and each optionable's history as first downloaded,
''' Data\Options\(country)\(symbol)\(symbol).his (TypeBar records, see modNSDataStorage); the
''' updates since then are CDBUpdates' files in the same folder.
''' </summary>
Partial Public Class CDBCD

    Private Const HISTORY_EXTENSION As String = ".his"
    ''' <summary>
    ''' The extension of a file set aside because it could not be decoded.
    ''' </summary>
    Private Const SET_ASIDE_EXTENSION As String = ".bad"

    Private ReadOnly msDataFolder As String
    Private ReadOnly mcolDatabases As New Dictionary(Of String, CClientDatabase)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal sDataFolder As String)
        msDataFolder = sDataFolder
    End Sub

    ''' <summary>
    ''' The symbols database of a country, which all symbol types share. It is made at first use
    ''' with the tables [Symbols] (Symbol, Country, Exchange, Type, Name), filled with the price-data
    ''' store's symbols of that country, and [UnderlyingSymbols] (Symbol, Country, Exchange, Type,
    ''' Optionable).
    ''' </summary>
    Public Function GetSymbolsDatabase(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As CClientDatabase
        Dim sNativeInfo As String = String.Empty
        Dim oDB As CClientDatabase = Nothing
        Dim sFile As String
        Dim bNew As Boolean

        Try
            If Not mcolDatabases.TryGetValue(sCountry, oDB) Then
                sFile = Path.Combine(msDataFolder, "Database", "Symbols_" & sCountry & ".otd")
                bNew = Not File.Exists(sFile)
                oDB = New CClientDatabase(sFile)
                If bNew Then CreateSymbolsTables(oDB)
                AddStoreSymbols(oDB, sCountry)
                mcolDatabases.Add(sCountry, oDB)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        Return oDB
    End Function

    Private Sub CreateSymbolsTables(ByVal oDB As CClientDatabase)
        oDB.ExecuteNonQuery("CREATE TABLE [Symbols] ([Symbol] TEXT(20), [Country] TEXT(20), [Exchange] TEXT(20), [Type] LONG, [Name] TEXT(255))")
        oDB.ExecuteNonQuery("CREATE TABLE [UnderlyingSymbols] ([Symbol] TEXT(20), [Country] TEXT(20), [Exchange] TEXT(20), [Type] LONG, [Optionable] YESNO)")
    End Sub

    ''' <summary>
    ''' Adds to [Symbols] the price store's symbols of the country that it lacks.
    ''' </summary>
    Private Sub AddStoreSymbols(ByVal oDB As CClientDatabase, ByVal sCountry As String)
        Dim nNumSymbols As Integer
        Dim nNumFields As Short
        Dim asCaption() As String = Nothing
        Dim anType() As enuFieldType = Nothing
        Dim avInfo(,) As Object = Nothing
        Dim qdf As DAO.QueryDef
        Dim colKnown As New Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If goGlobals Is Nothing OrElse goGlobals.goLoadSave Is Nothing Then Exit Sub
        Dim rs As DAO.Recordset = oDB.Database.OpenRecordset("SELECT [Symbol], [Exchange] FROM [Symbols]")
        Do While Not rs.EOF
            colKnown.Add(CStr(rs.Fields("Symbol").Value) & "|" & CStr(rs.Fields("Exchange").Value))
            rs.MoveNext()
        Loop
        rs.Close()

        goGlobals.goLoadSave.GetSymbols(String.Empty, nNumSymbols, nNumFields, asCaption, anType, avInfo)
        Dim nSymbol As Integer = Array.IndexOf(asCaption, "Symbol")
        Dim nCountry As Integer = Array.IndexOf(asCaption, "Country")
        Dim nExchange As Integer = Array.IndexOf(asCaption, "Exchange")
        For i As Integer = 0 To nNumSymbols - 1
            If String.Equals(CStr(avInfo(i, nCountry)), sCountry, StringComparison.OrdinalIgnoreCase) AndAlso colKnown.Add(CStr(avInfo(i, nSymbol)) & "|" & CStr(avInfo(i, nExchange))) Then
                qdf = oDB.Database.CreateQueryDef("", "PARAMETERS parSymbol Text ( 20 ), parCountry Text ( 20 ), parExchange Text ( 20 ), parType Long; " _
                    & "INSERT INTO [Symbols] ([Symbol], [Country], [Exchange], [Type], [Name]) VALUES (parSymbol, parCountry, parExchange, parType, '')")
                qdf.Parameters("parSymbol").Value = avInfo(i, nSymbol)
                qdf.Parameters("parCountry").Value = avInfo(i, nCountry)
                qdf.Parameters("parExchange").Value = avInfo(i, nExchange)
                qdf.Parameters("parType").Value = CInt(enuSymbolType.enuSymbolTypeStock)
                qdf.Execute(DAO.RecordsetOptionEnum.dbFailOnError)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' The optionable's history as first downloaded (modNSDataStorage.SaveNewHistory writes it).
    ''' </summary>
    Public Function GetHistoryFileName(ByVal tSymbol As TypeSymbol) As String
        Return Path.Combine(msDataFolder, "Options", tSymbol.sCountry, tSymbol.sSymbol, tSymbol.sSymbol & HISTORY_EXTENSION)
    End Function

    Public Function HistoryExists(ByVal tSymbol As TypeSymbol) As Boolean
        Return File.Exists(GetHistoryFileName(tSymbol))
    End Function

    ''' <summary>
    ''' The last nMaxRecs records of that history up to dEndDate; False when there are none. Raises
    ''' when the file cannot be decoded.
    ''' </summary>
    Public Function LoadHistory(ByVal tSymbol As TypeSymbol, ByVal dEndDate As Date, ByVal nMaxRecs As Integer, ByRef atBar() As TypeBar, ByRef nRecs As Integer) As Boolean
        Return TakeBars(ReadBars(GetHistoryFileName(tSymbol)), dEndDate, nMaxRecs, atBar, nRecs)
    End Function

    ''' <summary>
    ''' A file that could not be decoded: logged and set aside (renamed *.bad), the symbol's first
    ''' history with it when it is a history, so that the next update downloads the history anew.
    ''' </summary>
    Public Sub HandleDecodingException(ByVal sProc As String, ByVal ex As Exception, ByVal sCountry As String, ByVal nType As enuSymbolType, ByVal sFile As String, ByVal nFileType As modNSDataStorage.enuFileType)
        Dim sNativeInfo As String = String.Empty

        Try
            modOTError.Log("{0}: the {1} file {2} ({3}, type {4}) cannot be decoded and is set aside: {5}", sProc, nFileType, sFile, sCountry, nType, ex.Message)
            SetAside(sFile)
            If nFileType = modNSDataStorage.enuFileType.enuHistory Then SetAside(Path.ChangeExtension(sFile, HISTORY_EXTENSION))
        Catch exNative As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(exNative, Err.Number, Err.Description, exNative.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Sub SetAside(ByVal sFile As String)
        If Not File.Exists(sFile) Then Exit Sub
        File.Delete(sFile & SET_ASIDE_EXTENSION)
        File.Move(sFile, sFile & SET_ASIDE_EXTENSION)
    End Sub

    ''' <summary>
    ''' Deletes the symbol's files set aside, once its history has been downloaded anew.
    ''' </summary>
    Public Sub DeleteFileRequest(ByVal tSymbol As TypeSymbol)
        Dim sNativeInfo As String = String.Empty
        Dim sFolder As String = Path.GetDirectoryName(GetHistoryFileName(tSymbol))

        Try
            If Not Directory.Exists(sFolder) Then Exit Sub
            For Each sFile As String In Directory.GetFiles(sFolder, "*" & SET_ASIDE_EXTENSION)
                File.Delete(sFile)
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
