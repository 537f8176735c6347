Option Strict On

Imports VTBase70
Imports VTUtility70
Imports ICSharpCode.SharpZipLib.Zip
Imports System.IO
Imports System.Diagnostics
Imports System.Windows.Forms
Imports ICSharpCode.SharpZipLib.Core
Imports System.Security
Imports System.Runtime.InteropServices

''' <summary>
''' Keeps one COptionable per symbol in a memory cache and fills it from local chain and history
''' files or, on request, from downloads. LoadOptionable reads only what is already on disk,
''' UpdateOptionable downloads and writes the results back, and Sort works only on entries already
''' cached. The public members catch exceptions through the native-exception filter and log them
''' rather than rethrowing.
''' </summary>
Public Class COptionsDataManager
    Implements IOptionsDataManager

    ''' <summary>
    ''' Keyed only by the symbol text, with case-sensitive default comparison, so the same symbol on
    ''' two countries or exchanges shares one entry; LoadOptionable and UpdateOptionable add to it
    ''' and nothing in this class removes entries.
    ''' </summary>
    Private maoOptionData As New Dictionary(Of String, COptionable)
    ''' <summary>
    ''' Re-entrancy guard for UpdateOptionable, set for the length of one update and cleared in its
    ''' Finally block.
    ''' </summary>
    Private mbBusy As Boolean
    Private moDbVersionPrevVolume As Version = CClientDatabase.LayoutVersion
    ''' <summary>
    ''' Minimum options-database version at which the UnderlyingSymbols table is read by
    ''' LoadOptionable and written by UpdateOptionable; below it the database flag is neither read
    ''' nor updated.
    ''' </summary>
    Private moDbVersionUnderlying As Version = CClientDatabase.LayoutVersion
    ''' <summary>
    ''' Initialize only logs when the installed options database is older than this; loading
    ''' continues regardless.
    ''' </summary>
    Private moDbVersionRequired As Version = CClientDatabase.LayoutVersion

    ''' <summary>
    ''' The options module's licence check (modNSDataMain.goSecurity) is made with the manager.
    ''' </summary>
    Public Sub New()
        ' The security object is created only when none exists yet, so later managers reuse the
        ' first instance.
        If goSecurity Is Nothing Then goSecurity = New CSecurity
    End Sub

    ''' <summary>
    ''' Only checks preconditions and logs a version mismatch for the US options database; it
    ''' changes no state, so skipping it affects nothing but the log.
    ''' </summary>
    Public Sub Initialize(ByVal sDatabasePath As String) Implements IOptionsDataManager.Initialize
        Const sPROC = "COptionsDataManager.Initialize"
        Dim sNativeInfo As String = String.Empty
        Dim oDB As CClientDatabase

        Try

            If goSecurity Is Nothing OrElse Not goSecurity.AuthorizedOptionsModule Then
                Exit Sub
            End If

            If goDBCD Is Nothing Then Exit Sub

            oDB = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeOption)
            ' Uses System.Version ordering, e.g. an installed 2.1 against a required 2.3 is
            ' logged, while a Nothing database is skipped without a log entry.
            If oDB IsNot Nothing AndAlso oDB.DatabaseVersion < moDbVersionRequired Then _
                modOTError.Log("Incorrent version for options database: installed={0}, required={1}", oDB.DatabaseVersion.ToString, moDbVersionRequired.ToString)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Reached only when FilterNativeException returns True; it fills sNativeInfo at filter
            ' time, before the stack unwinds, and that text is appended to the managed trace.
            ' Exceptions the filter rejects propagate to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Sub Terminate() Implements IOptionsDataManager.Terminate
        Const sPROC = "COptionsDataManager.Terminate"
        Dim sNativeInfo As String = String.Empty

        Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' UpdateOptionable returns False immediately while this is True, so callers can poll it before
    ''' requesting an update.
    ''' </summary>
    Public ReadOnly Property Busy() As Boolean Implements IOptionsDataManager.Busy
        Get
            Const sPROC = "COptionsDataManager.get_Busy"
            Dim sNativeInfo As String = String.Empty

            Try
                Return mbBusy
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when unauthorized or when goDBCD is missing, and also after a logged
    ''' exception, since the function then ends without a Return.
    ''' </summary>
    Public Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable Implements IOptionsDataManager.LoadOptionable
        Const sPROC = "COptionsDataManager.LoadOptionable"
        Dim sNativeInfo As String = String.Empty
        Dim tSymbol As TypeSymbol
        Dim oOptionable As COptionable
        Dim oDB As CClientDatabase
        Dim dDate As Date

        Try

            If Not goSecurity.AuthorizedOptionsModule Then
                Return Nothing
            End If

            If goDBCD Is Nothing Then
                Return Nothing
            End If

            ' A cache hit ignores sCountry, sExchange and nSymbolType and returns whatever was
            ' first stored under this symbol text.
            If maoOptionData.TryGetValue(sSymbol, oOptionable) Then
                Return oOptionable
            End If

            oOptionable = New COptionable(sSymbol)
            oDB = goDBCD.GetSymbolsDatabase(sCountry, enuSymbolType.enuSymbolTypeOption)
            ' The UnderlyingSymbols lookup is used only on a database of at least
            ' moDbVersionUnderlying; otherwise SupportsOptions keeps the value COptionable's
            ' constructor gave it.
            If oDB IsNot Nothing AndAlso oDB.DatabaseVersion >= moDbVersionUnderlying Then
                oOptionable.SupportsOptions = Me.IsOptionableSymbol(oDB, sSymbol, sCountry, sExchange, nSymbolType)
            End If
            ' The type is always enuSymbolTypeOptionableEquity, whatever nSymbolType says, so the
            ' chain and history paths are the same ones UpdateOptionable writes to.
            tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeOptionableEquity)
            ' Both loads return False when nothing is on disk, but their results are ignored, so a
            ' symbol with no local files is still cached.
            Call LoadOptionableChain(oOptionable, tSymbol)
            Call LoadOptionableHistory(tSymbol, oOptionable)
            ' Falls back to local evidence: for example, a symbol the database does not flag, with
            ' no chain but with a history start date, ends up True.
            If Not oOptionable.SupportsOptions Then
                oOptionable.SupportsOptions = oOptionable.HasChain OrElse oOptionable.HistoryStartDate <> Nothing
            End If

            oOptionable.Updated = dDate
            maoOptionData.Add(sSymbol, oOptionable)

            Return oOptionable

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' bChain and bModeledData are independent; with both False only the Updated stamp changes.
    ''' Returns False when busy, unauthorized, or when a requested download fails, and also after a
    ''' logged exception (the Boolean default).
    ''' </summary>
    Public Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                     ByVal bChain As Boolean, ByVal bModeledData As Boolean) As Boolean Implements IOptionsDataManager.UpdateOptionable
        Const sPROC = "COptionsDataManager.UpdateOptionable"
        Dim sNativeInfo As String = String.Empty
        Dim oOptionable As COptionable
        Dim oContract As COptionContract
        Dim tSymbol As TypeSymbol
        Dim oDB As CClientDatabase
        Dim oChain As IList(Of IOptionContract)
        Dim dDate As Date

        Try

            ' A second call while one is running returns False at once instead of waiting for the
            ' first to finish.
            If mbBusy Then Return False

            mbBusy = True
            ' The inner Try/Finally makes every early Return False below, and any exception, clear
            ' mbBusy before leaving.
            Try

                If Not goSecurity.AuthorizedOptionsModule Then Return False
                ' Unlike LoadOptionable, a missing entry is created empty without reading disk, so
                ' the update starts from no chain and no history.
                If Not maoOptionData.TryGetValue(sSymbol, oOptionable) Then
                    oOptionable = New COptionable(sSymbol)
                    maoOptionData.Add(sSymbol, oOptionable)
                End If

                tSymbol = New TypeSymbol(sSymbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeOptionableEquity)

                If bChain Then
                    oChain = goOmniDataDownload.DownloadOptionChain(sSymbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeOptionableEquity, Now.Date, dDate)
                    ' A Nothing result aborts before the existing chain is cleared; an empty list
                    ' counts as success and empties the chain.
                    If oChain Is Nothing Then Return False

                    ' Existing contracts are dropped only after a successful download, then
                    ' rebuilt from the contracts IsValidOption accepts.
                    oOptionable.ClearChain()
                    For Each oContract In oChain
                        If oOptionable.IsValidOption(oContract.Contract) Then
                            oOptionable.AddContract(oContract)
                        End If
                    Next

                    ' Uses the raw downloaded count, not the count kept after filtering, so a
                    ' chain whose contracts were all rejected still sets SupportsOptions.
                    oOptionable.SupportsOptions = oChain.Count > 0

                    ' The flag is written back to UnderlyingSymbols only on a database of at least
                    ' moDbVersionUnderlying, mirroring the read in LoadOptionable.
                    oDB = goDBCD.GetSymbolsDatabase(tSymbol.sCountry, enuSymbolType.enuSymbolTypeOption)
                    If oDB IsNot Nothing AndAlso oDB.DatabaseVersion >= moDbVersionUnderlying Then
                        Call UpdateOptionableFlag(oDB, tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, oOptionable.SupportsOptions)
                    End If

                    ' Save the data
                    Call SaveOptionableChain(oOptionable, tSymbol)
                End If

                If bModeledData Then
                    ' A failed history download returns False after any chain above has already
                    ' been saved, and leaves the in-memory history as it was.
                    If Not DownloadOptionableHistory(tSymbol) Then Return False
                    Call LoadOptionableHistory(tSymbol, oOptionable)
                End If

                ' Mark the current date on this update
                oOptionable.Updated = Now

            Finally
                mbBusy = False
            End Try

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Symbols not in the cache are ignored, so callers must load or update a symbol before sorting
    ''' its chain.
    ''' </summary>
    Public Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean) Implements IOptionsDataManager.Sort
        Const sPROC = "COptionsDataManager.Sort"
        Dim sNativeInfo As String = String.Empty
        Dim oOptionable As COptionable

        Try

            If maoOptionData.TryGetValue(sSymbol, oOptionable) Then
                ' Sort the chain
                oOptionable.Sort(fStock, oComparer, bForceSort)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the info file only when the symbol's history directory exists; otherwise it returns
    ''' False and the optionable is left unchanged.
    ''' </summary>
    Private Function LoadOptionableChain(ByVal oOptionable As COptionable, ByVal tSymbol As TypeSymbol) As Boolean
        Const sPROC = "COptionsDataManager.LoadOptionableChain"
        Dim sPath As String

        If Not goSecurity.AuthorizedOptionsModule Then Return False
        If goDBUpdates Is Nothing Then Return False

        sPath = goDBUpdates.GetHistoryPath(tSymbol)

        If Not Directory.Exists(sPath) Then Return False

        oOptionable.Load(goDBUpdates.GetInfoFileName(tSymbol))

        Return True

    End Function

    ''' <summary>
    ''' Uses the same goDBUpdates path and info file name as LoadOptionableChain, so a saved chain
    ''' is what the next load reads; the directory is created on the first save.
    ''' </summary>
    Private Function SaveOptionableChain(ByVal oOptionable As COptionable, ByVal tSymbol As TypeSymbol) As Boolean
        Const sPROC = "COptionManager.SaveOptionableHistory"
        Dim sPath As String

        If Not goSecurity.AuthorizedOptionsModule Then Return False
        If goDBUpdates Is Nothing Then Return False

        sPath = goDBUpdates.GetHistoryPath(tSymbol)

        If Not Directory.Exists(sPath) Then
            Directory.CreateDirectory(sPath)
        End If

        oOptionable.Save(goDBUpdates.GetInfoFileName(tSymbol))

        Return True
    End Function

    ''' <summary>
    ''' Reads bars up to goGlobals.OT_Now with no count limit and copies each bar's interest rate
    ''' and call/put IV fields into a history record; the field mapping is the inverse of the one in
    ''' DownloadOptionableHistory, so a field added here must be added there too.
    ''' </summary>
    Private Function LoadOptionableHistory(ByVal tSymbol As TypeSymbol, ByVal oOptionable As COptionable) As Boolean
        Dim atBar() As TypeBar
        Dim i As Integer
        Dim nCount As Integer
        Dim tR As TypeOptionableHistoryRecord

        If Not LoadHistory(tSymbol, goGlobals.OT_Now, Integer.MaxValue, atBar, nCount) Then Return False

        ' Begin and End bracket the adds and are reached only after LoadHistory succeeds, so a
        ' failed read leaves the optionable's history untouched.
        oOptionable.BeginAddHistory()
        For i = 0 To nCount - 1

            tR.Date = atBar(i).dDate
            tR.fInterestRate = atBar(i).tQuote.fIR
            tR.tParamsCalls.IVA = atBar(i).tQuote.tIVCalls.fIVA
            tR.tParamsCalls.IVB = atBar(i).tQuote.tIVCalls.fIVB
            tR.tParamsCalls.IVC = atBar(i).tQuote.tIVCalls.fIVC
            tR.tParamsCalls.IVD = atBar(i).tQuote.tIVCalls.fIVD
            tR.tParamsCalls.IVE = atBar(i).tQuote.tIVCalls.fIVE
            tR.tParamsCalls.IVAvg = atBar(i).tQuote.tIVCalls.fIVAvg
            tR.tParamsPuts.IVA = atBar(i).tQuote.tIVPuts.fIVA
            tR.tParamsPuts.IVB = atBar(i).tQuote.tIVPuts.fIVB
            tR.tParamsPuts.IVC = atBar(i).tQuote.tIVPuts.fIVC
            tR.tParamsPuts.IVD = atBar(i).tQuote.tIVPuts.fIVD
            tR.tParamsPuts.IVE = atBar(i).tQuote.tIVPuts.fIVE
            tR.tParamsPuts.IVAvg = atBar(i).tQuote.tIVPuts.fIVAvg

            oOptionable.AddHistoryRecord(tR)
        Next

        oOptionable.EndAddHistory()

        Return True
    End Function

    ''' <summary>
    ''' Chooses a start date, downloads the option history from it to now, converts the records to
    ''' bars, writes them, refreshes the caches and finally removes the symbol's file request.
    ''' </summary>
    Private Function DownloadOptionableHistory(ByVal tSymbol As TypeSymbol) As Boolean
        Dim atOH() As TypeOptionableHistoryRecord
        Dim atBar() As TypeBar
        Dim i As Integer
        Dim nCount As Integer
        Dim bSymbolCached As Boolean
        Dim dEndDate As Date

        ' When neither store has history, the fixed early date both requests the full history and
        ' marks the new-file path taken below.
        If Not goDBCD.HistoryExists(tSymbol) AndAlso _
           Not goDBUpdates.HistoryExists(tSymbol) Then
            dEndDate = CDate(#1/1/1900#)
        Else
            If Not DetermineSymbolEndDate(tSymbol, dEndDate, bSymbolCached) Then Return False
        End If

        If Not goOmniDataDownload.DownloadOptionableHistory(tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, tSymbol.nType, _
                                                            dEndDate, Now, nCount, atOH) Then Return False

        ' With nCount = 0 this makes an empty array, so the copy loop runs zero times and an empty
        ' set is still written.
        ReDim atBar(nCount - 1)
        For i = 0 To nCount - 1

            atBar(i).dDate = atOH(i).Date
            atBar(i).tQuote.fIR = atOH(i).fInterestRate
            atBar(i).tQuote.tIVCalls.fIVA = atOH(i).tParamsCalls.IVA
            atBar(i).tQuote.tIVCalls.fIVB = atOH(i).tParamsCalls.IVB
            atBar(i).tQuote.tIVCalls.fIVC = atOH(i).tParamsCalls.IVC
            atBar(i).tQuote.tIVCalls.fIVD = atOH(i).tParamsCalls.IVD
            atBar(i).tQuote.tIVCalls.fIVE = atOH(i).tParamsCalls.IVE
            atBar(i).tQuote.tIVCalls.fIVAvg = atOH(i).tParamsCalls.IVAvg
            atBar(i).tQuote.tIVPuts.fIVA = atOH(i).tParamsPuts.IVA
            atBar(i).tQuote.tIVPuts.fIVB = atOH(i).tParamsPuts.IVB
            atBar(i).tQuote.tIVPuts.fIVC = atOH(i).tParamsPuts.IVC
            atBar(i).tQuote.tIVPuts.fIVD = atOH(i).tParamsPuts.IVD
            atBar(i).tQuote.tIVPuts.fIVE = atOH(i).tParamsPuts.IVE
            atBar(i).tQuote.tIVPuts.fIVAvg = atOH(i).tParamsPuts.IVAvg
        Next

        ' The sentinel chooses between creating a history with SaveNewHistory and merging with
        ' UpdateHistory; Date.MinValue from DetermineSymbolEndDate is not the sentinel and so
        ' takes the merge path.
        If (dEndDate = CDate(#1/1/1900#)) Then
            Call SaveNewHistory(tSymbol, atBar, nCount, False)
        Else
            goDBUpdates.UpdateHistory(tSymbol, atBar, nCount, False)
        End If
        Call UpdateCachedQuotes(tSymbol, atBar, nCount)
        Call UpdateCachedCorrections(tSymbol, CBool(IIf(bSymbolCached, False, False)), atBar, nCount)

        ' Runs only after the history and caches have been written, so a failure earlier keeps the
        ' request in place.
        Call goDBCD.DeleteFileRequest(tSymbol)

        Return True

    End Function

    ''' <summary>
    ''' Loads a single record up to Date.MaxValue from each source in turn and takes the date of the
    ''' last bar returned; the cache is tried first and sets bSymbolCached, then goDBUpdates, then
    ''' goDBCD, and with no data the date becomes Date.MinValue.
    ''' </summary>
    Private Function DetermineSymbolEndDate(ByRef tSymbol As TypeSymbol, ByRef dEndDate As Date, ByRef bSymbolCached As Boolean) As Boolean
        Const sPROC = "CBatchDownload.DownloadSymbol"
        Dim atBar() As TypeBar
        Dim nRecs As Integer
        Dim sHistoryFileName As String

        bSymbolCached = False

        If LoadCachedHistory(tSymbol, Date.MaxValue, 1, atBar, nRecs) Then
            dEndDate = atBar(nRecs - 1).dDate
            bSymbolCached = True
        Else
            ' Only the non-cached loads are guarded; an exception there is reported against the
            ' history file and returns False, which stops DownloadOptionableHistory before any
            ' download.
            Try

                If goDBUpdates.LoadHistory(tSymbol, Date.MaxValue, 1, atBar, nRecs) Then
                    ' Only the goDBUpdates result is sorted before its last element is taken,
                    ' using TypeBar's own comparison.
                    System.Array.Sort(atBar)
                    dEndDate = atBar(nRecs - 1).dDate
                ElseIf goDBCD.LoadHistory(tSymbol, Date.MaxValue, 1, atBar, nRecs) Then
                    dEndDate = atBar(nRecs - 1).dDate
                Else
                    dEndDate = Date.MinValue
                End If

            Catch ex As Exception
                sHistoryFileName = goDBUpdates.GetHistoryFileName(tSymbol)
                goDBCD.HandleDecodingException(sPROC, ex, tSymbol.sCountry, tSymbol.nType, sHistoryFileName, modNSDataStorage.enuFileType.enuHistory)
                Return False
            End Try

        End If

        Return True

    End Function

    ''' <summary>
    ''' Matches on symbol only; country, exchange and type are not in the query, and any non-null
    ''' result counts as optionable.
    ''' </summary>
    Private Function IsOptionableSymbol(ByVal oDB As CClientDatabase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Dim sQuery As String
        Dim oValue As Object

        sQuery = String.Format("SELECT [Symbol] FROM [UnderlyingSymbols] WHERE [Symbol] = '{0}' AND [Optionable] = True", modDBUtils.SQLFixup(sSymbol))
        oValue = oDB.ExecuteScalar(sQuery)

        If oValue Is Nothing OrElse IsDBNull(oValue) Then Return False
        Return True
    End Function

    ' Mark the optionable flag in the database
    Private Sub UpdateOptionableFlag(ByVal oDB As CClientDatabase, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bOptionable As Boolean)
        Const sPROC = "CCQEventLogEngine.UpdateOptionableFlag"
        Dim sQuery As String
        Dim oValue As Object

        ' Three outcomes: a row whose flag differs is updated, a row that already matches is left
        ' alone, and a missing row is inserted only when bOptionable is True; e.g. no row and
        ' bOptionable False runs no statement.
        sQuery = String.Empty
        sQuery = String.Format("SELECT [Optionable] FROM [UnderlyingSymbols] WHERE [Symbol] = '{0}'", modDBUtils.SQLFixup(sSymbol))
        oValue = oDB.ExecuteScalar(sQuery)

        sQuery = String.Empty
        If oValue IsNot Nothing AndAlso Not IsDBNull(oValue) Then

            If bOptionable <> CBool(oValue) Then
                ' Writes the literal True or False, the same form IsOptionableSymbol tests with
                ' [Optionable] = True.
                sQuery = String.Format("UPDATE [UnderlyingSymbols] SET [Optionable] = {0} WHERE [Symbol] = '{1}'", IIf(bOptionable, "True", "False"), modDBUtils.SQLFixup(sSymbol))
            End If

        ElseIf bOptionable Then

            sQuery = String.Format("INSERT INTO [UnderlyingSymbols] ([Symbol],[Country],[Exchange],[Type],[Optionable]) VALUES('{0}','{1}','{2}',{3},True)", _
                                   modDBUtils.SQLFixup(sSymbol), modDBUtils.SQLFixup(sCountry), modDBUtils.SQLFixup(sExchange), CInt(nSymbolType))
        End If

        ' An empty query means there was nothing to change, so no statement is sent.
        If sQuery <> String.Empty Then oDB.ExecuteNonQuery(sQuery)
    End Sub

End Class
