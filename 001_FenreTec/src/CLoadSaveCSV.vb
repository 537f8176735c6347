Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modOTError

''' <summary>
''' The CSV price-data store: one text file of bars per symbol, country, exchange, periodicity and
''' compression under a data folder (the program's is AppPath\Data\CSV). Each file holds the header
''' line "Date,Open,High,Low,Close,Volume,OpenInt" and then one bar a line, oldest first, the date as
''' yyyy-MM-dd HH:mm:ss and the numbers in the invariant culture. Where a member takes sPath and it
''' is not empty, that folder is used instead of the one given to the constructor. Public members
''' catch only the exceptions FilterNativeException accepts, log them and return the type's default.
''' </summary>
Public Class CLoadSaveCSV
    Implements INSLoadSave

    Private Const CSV_HEADER As String = "Date,Open,High,Low,Close,Volume,OpenInt"
    Private Const CSV_DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss"
    Private Const CSV_FORMAT_NAME As String = "CSV"
    Private Const CSV_LIST_ALL As String = "All"

    Private msFolder As String                                  'The data folder of the store

    ''' <summary>
    ''' sFolder is the data folder; Initialize creates it.
    ''' </summary>
    Public Sub New(ByVal sFolder As String)
        msFolder = sFolder
    End Sub

    Public Sub Initialize() Implements INSLoadSave.Initialize
        Dim sNativeInfo As String = String.Empty
        Try
            Directory.CreateDirectory(msFolder)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub Terminate() Implements INSLoadSave.Terminate
    End Sub

    Public ReadOnly Property VendorName() As String Implements INSLoadSave.VendorName
        Get
            Return CSV_FORMAT_NAME
        End Get
    End Property

    Public ReadOnly Property [ReadOnly]() As Boolean Implements INSLoadSave.ReadOnly
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property DirectoryBased() As Boolean Implements INSLoadSave.DirectoryBased
        Get
            Return True
        End Get
    End Property

    Default Public ReadOnly Property IsInstalled(ByVal nSymbolType As enuSymbolType, ByVal bFuzzyAnswer As Boolean) As Boolean Implements INSLoadSave.IsInstalled
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The CSV store keeps the program's own symbol.
    ''' </summary>
    Public Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String Implements INSLoadSave.VendorSymbol
        Return sOTSymbol
    End Function

    ''' <summary>
    ''' True when the folder (the store's own when sPath is empty) exists or could be created.
    ''' </summary>
    Public Function ValidPath(ByVal sPath As String) As Boolean Implements INSLoadSave.ValidPath
        Dim sNativeInfo As String = String.Empty
        Try
            Directory.CreateDirectory(GetFolder(sPath))
            ValidPath = True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The file of the series: Folder\Country\Symbol.Exchange.Periodicity_Compression.csv, where
    ''' Periodicity is the enuPeriodicity member's name without "enuPeriod" (e.g.
    ''' Data\CSV\US\MSFT.NASDAQ.Daily_1.csv). An empty country puts the file in the folder itself.
    ''' </summary>
    Public ReadOnly Property FullPath(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String Implements INSLoadSave.FullPath
        Get
            Dim sPeriod As String = nPeriodicity.ToString().Replace("enuPeriod", "")
            Return Path.Combine(Path.Combine(GetFolder(sPath), sCountry), String.Concat(sSymbol, ".", sExchange, ".", sPeriod, "_", nCompression.ToString(CultureInfo.InvariantCulture), ".csv"))
        End Get
    End Property

    ''' <summary>
    ''' Fills the arrays with the stored bars dated at or before dMarketDate (all when it is the zero
    ''' date), the last lMaxNumRec of them when lMaxNumRec is above 0, and dLastUpdated with the
    ''' file's last write time. Returns the number of bars; 0 when there is no file.
    ''' </summary>
    Public Function LoadData(ByVal sSymbol As String, _
                      ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sPath As String, _
                      ByVal nProfileMode As enuProfileMode, ByVal lMaxNumRec As Integer, ByVal dMarketDate As Date, _
                      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                      ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, _
                      ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, _
                      ByRef dLastUpdated As Date) As Integer Implements INSLoadSave.LoadData
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sFile As String = FullPath(sSymbol, sCountry, sExchange, nSymbolType, sPath, nPeriodicity, nCompression)
            If Not File.Exists(sFile) Then Return 0

            Dim colLines As List(Of String) = ReadBarLines(sFile)
            Dim lCount As Integer = colLines.Count
            If dMarketDate <> Date.MinValue Then
                Do While lCount > 0 AndAlso LineDate(colLines(lCount - 1)) > dMarketDate
                    lCount = lCount - 1
                Loop
            End If
            Dim lFirst As Integer = 0
            If lMaxNumRec > 0 AndAlso lCount > lMaxNumRec Then lFirst = lCount - lMaxNumRec
            lCount = lCount - lFirst

            ReDim adDate(lCount - 1)
            ReDim afOpen(lCount - 1)
            ReDim afHigh(lCount - 1)
            ReDim afLow(lCount - 1)
            ReDim afClose(lCount - 1)
            ReDim afVolume(lCount - 1)
            ReDim afOpenInt(lCount - 1)
            For lRec As Integer = 0 To lCount - 1
                Dim asFields() As String = colLines(lFirst + lRec).Split(","c)
                adDate(lRec) = Date.ParseExact(asFields(0), CSV_DATE_FORMAT, CultureInfo.InvariantCulture)
                afOpen(lRec) = Single.Parse(asFields(1), CultureInfo.InvariantCulture)
                afHigh(lRec) = Single.Parse(asFields(2), CultureInfo.InvariantCulture)
                afLow(lRec) = Single.Parse(asFields(3), CultureInfo.InvariantCulture)
                afClose(lRec) = Single.Parse(asFields(4), CultureInfo.InvariantCulture)
                afVolume(lRec) = Single.Parse(asFields(5), CultureInfo.InvariantCulture)
                afOpenInt(lRec) = Single.Parse(asFields(6), CultureInfo.InvariantCulture)
            Next lRec
            dLastUpdated = File.GetLastWriteTime(sFile)
            LoadData = lCount
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes the first lNumRec bars of the arrays (oldest first). With bAppend False they replace
    ''' the file; with bAppend True the stored bars dated before the first given bar are kept and the
    ''' given bars follow them, so a bar sent again replaces the stored one. sName and nBarsSaved are
    ''' not used: the dates alone place the bars. Returns the number of bars in the file afterwards.
    ''' </summary>
    Public Function SaveData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bAppend As Boolean, ByVal lNumRec As Integer, ByRef adDate() As Date, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afOpenInt() As Single, ByVal nBarsSaved As Integer) As Integer Implements INSLoadSave.SaveData
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sFile As String = FullPath(sSymbol, sCountry, sExchange, nSymbolType, sPath, nPeriodicity, nCompression)
            Dim colLines As New List(Of String)

            If bAppend AndAlso lNumRec > 0 AndAlso File.Exists(sFile) Then
                For Each sLine As String In ReadBarLines(sFile)
                    If LineDate(sLine) >= adDate(0) Then Exit For
                    colLines.Add(sLine)
                Next
            End If
            For lRec As Integer = 0 To lNumRec - 1
                colLines.Add(String.Join(",", adDate(lRec).ToString(CSV_DATE_FORMAT, CultureInfo.InvariantCulture), _
                                         FormatValue(afOpen(lRec)), FormatValue(afHigh(lRec)), FormatValue(afLow(lRec)), _
                                         FormatValue(afClose(lRec)), FormatValue(afVolume(lRec)), FormatValue(afOpenInt(lRec))))
            Next lRec

            Directory.CreateDirectory(Path.GetDirectoryName(sFile))
            colLines.Insert(0, CSV_HEADER)
            File.WriteAllLines(sFile, colLines.ToArray())
            SaveData = colLines.Count - 1
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the file of that series only.
    ''' </summary>
    Public Sub DeleteSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                     ByVal sPath As String, ByVal nProfileMode As enuProfileMode, _
                     ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                     ByVal bRefresh As Boolean) Implements INSLoadSave.DeleteSymbol
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sFile As String = FullPath(sSymbol, sCountry, sExchange, nSymbolType, sPath, nPeriodicity, nCompression)
            If File.Exists(sFile) Then File.Delete(sFile)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every file and sub-folder under the store's folder; the folder itself stays.
    ''' </summary>
    Public Sub DeleteAllData(ByVal nProfileMode As enuProfileMode) Implements INSLoadSave.DeleteAllData
        Dim sNativeInfo As String = String.Empty
        Try
            If Not Directory.Exists(msFolder) Then Exit Sub
            For Each sFile As String In Directory.GetFiles(msFolder)
                File.Delete(sFile)
            Next
            For Each sDir As String In Directory.GetDirectories(msFolder)
                Directory.Delete(sDir, True)
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The countries are the sub-folders of the store's folder.
    ''' </summary>
    Public Sub GetCountries(ByRef lNumCountries As Short, ByRef asCountries() As String) Implements INSLoadSave.GetCountries
        Dim sNativeInfo As String = String.Empty
        Try
            Dim asDirs() As String = New String() {}
            If Directory.Exists(msFolder) Then asDirs = Directory.GetDirectories(msFolder)
            ReDim asCountries(asDirs.Length - 1)
            For nIndex As Integer = 0 To asDirs.Length - 1
                asCountries(nIndex) = Path.GetFileName(asDirs(nIndex))
            Next nIndex
            lNumCountries = CShort(asDirs.Length)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The store has one list, "All", of every symbol it holds.
    ''' </summary>
    Public Sub GetLists(ByVal nSymbolType As enuSymbolType, ByRef lNumLists As Integer, ByRef asLists() As String) Implements INSLoadSave.GetLists
        lNumLists = 1
        asLists = New String() {CSV_LIST_ALL}
    End Sub

    ''' <summary>
    ''' Every symbol with a file, once per symbol, country and exchange, whatever sList names (the
    ''' store has one list). Three string fields, Symbol, Country and Exchange;
    ''' avInfo(symbol, field) holds their values.
    ''' </summary>
    Public Sub GetSymbols(ByVal sList As String, ByRef lNumSymbols As Integer, ByRef nNumFields As Short, ByRef asCaption() As String, ByRef anType() As enuFieldType, ByRef avInfo(,) As Object) Implements INSLoadSave.GetSymbols
        Dim sNativeInfo As String = String.Empty
        Try
            Dim colKeys As New List(Of String)
            Dim colSymbols As New List(Of String())
            If Directory.Exists(msFolder) Then
                For Each sFile As String In Directory.GetFiles(msFolder, "*.csv", SearchOption.AllDirectories)
                    Dim asSymbol() As String = SplitFileName(msFolder, sFile)
                    Dim sKey As String = String.Join(vbTab, asSymbol)
                    If Not colKeys.Contains(sKey) Then
                        colKeys.Add(sKey)
                        colSymbols.Add(asSymbol)
                    End If
                Next
            End If

            nNumFields = 3
            asCaption = New String() {"Symbol", "Country", "Exchange"}
            anType = New enuFieldType() {enuFieldType.enuFieldTypeString, enuFieldType.enuFieldTypeString, enuFieldType.enuFieldTypeString}
            lNumSymbols = colSymbols.Count
            ReDim avInfo(lNumSymbols - 1, nNumFields - 1)
            For lIndex As Integer = 0 To lNumSymbols - 1
                For nField As Integer = 0 To nNumFields - 1
                    avInfo(lIndex, nField) = colSymbols(lIndex)(nField)
                Next nField
            Next lIndex
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the symbol's first file (by full name) under the folder: country, exchange and the
    ''' dates of its first and last bars. False when the symbol has no file or the file no bars.
    ''' </summary>
    Public Function GetSymbolInfo(ByVal sPath As String, ByVal sSymbol As String, ByRef tSymbolInfo As TypeSymbolInfo) As Boolean Implements INSLoadSave.GetSymbolInfo
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sFolder As String = GetFolder(sPath)
            If Not Directory.Exists(sFolder) Then Return False
            Dim asFiles() As String = Directory.GetFiles(sFolder, sSymbol & ".*.csv", SearchOption.AllDirectories)
            Array.Sort(asFiles, StringComparer.OrdinalIgnoreCase)
            For Each sFile As String In asFiles
                Dim asSymbol() As String = SplitFileName(sFolder, sFile)
                If Not String.Equals(asSymbol(0), sSymbol, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim colLines As List(Of String) = ReadBarLines(sFile)
                If colLines.Count = 0 Then Continue For
                tSymbolInfo.sCountry = asSymbol(1)
                tSymbolInfo.sExchange = asSymbol(2)
                tSymbolInfo.dStartDate = LineDate(colLines(0))
                tSymbolInfo.dEndDate = LineDate(colLines(colLines.Count - 1))
                Return True
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The files are read at each call, so there is nothing to refresh.
    ''' </summary>
    Public Sub Refresh(ByVal nSymbolType As enuSymbolType) Implements INSLoadSave.Refresh
    End Sub

    ''' <summary>
    ''' This store for "CSV", Nothing for any other format.
    ''' </summary>
    Public Function GetOtherFormat(ByVal sFormatName As String) As INSLoadSave Implements INSLoadSave.GetOtherFormat
        If String.Equals(sFormatName, CSV_FORMAT_NAME, StringComparison.OrdinalIgnoreCase) Then Return Me
        Return Nothing
    End Function

    Private Function GetFolder(ByVal sPath As String) As String
        If String.IsNullOrEmpty(sPath) Then Return msFolder
        Return sPath
    End Function

    ''' <summary>
    ''' The bar lines of a file, without the header and blank lines.
    ''' </summary>
    Private Function ReadBarLines(ByVal sFile As String) As List(Of String)
        Dim colLines As New List(Of String)
        For Each sLine As String In File.ReadAllLines(sFile)
            If sLine.Trim().Length > 0 AndAlso Not sLine.StartsWith("Date,", StringComparison.OrdinalIgnoreCase) Then colLines.Add(sLine)
        Next
        Return colLines
    End Function

    Private Function LineDate(ByVal sLine As String) As Date
        Return Date.ParseExact(sLine.Substring(0, sLine.IndexOf(","c)), CSV_DATE_FORMAT, CultureInfo.InvariantCulture)
    End Function

    Private Function FormatValue(ByVal fValue As Single) As String
        Return fValue.ToString("R", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Symbol, country and exchange of a file named as FullPath names it. The name is split from
    ''' the right, so a symbol may hold dots.
    ''' </summary>
    Private Function SplitFileName(ByVal sFolder As String, ByVal sFile As String) As String()
        Dim sName As String = Path.GetFileNameWithoutExtension(sFile)
        Dim sDir As String = Path.GetDirectoryName(Path.GetFullPath(sFile))
        Dim sCountry As String = String.Empty
        If Not String.Equals(sDir, Path.GetFullPath(sFolder).TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase) Then sCountry = Path.GetFileName(sDir)
        Dim nPeriodDot As Integer = sName.LastIndexOf("."c)
        If nPeriodDot <= 0 Then Return New String() {sName, sCountry, String.Empty}
        Dim nExchangeDot As Integer = sName.LastIndexOf("."c, nPeriodDot - 1)
        If nExchangeDot < 0 Then Return New String() {sName.Substring(0, nPeriodDot), sCountry, String.Empty}
        Return New String() {sName.Substring(0, nExchangeDot), sCountry, sName.Substring(nExchangeDot + 1, nPeriodDot - nExchangeDot - 1)}
    End Function

    ''' <summary>
    ''' Raises an error in the store and logs it: -1 when marked solved, else -2.
    ''' </summary>
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Dim sStackTrace As String = String.Empty

        Try
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CLoadSaveCSV.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

End Class
