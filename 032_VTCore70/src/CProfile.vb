Option Strict Off
Option Explicit On

Imports System.IO
Imports VTBase70
Imports VTUtility70

''' <summary>
''' A profile (modUtilityMain.goProfile): the database Profiles\&lt;name&gt;.otp under the
''' program's folder. Its INI table holds the profile's settings and timeframes; FocusList holds
''' its symbols, with each timeframe's signal columns that the symbols' analysis writes, as do
''' FocusList_&lt;strategy&gt; and "FocusList_All Strategies" for the strategies of goVote;
''' PatternStats0 to PatternStats5 hold the latest pattern of each strength.
''' </summary>
Public Class CProfile

    Friend Const EXTENSION As String = ".otp"
    Friend Const FOCUS_LIST As String = "FocusList"
    Private Const INI_TABLE As String = "INI"
    Private Const INI_SECTION_PROFILE As String = "Profile"
    Private Const INI_SECTION_TIMEFRAMES As String = "Timeframes"
    Private Const INI_SECTION_STRATEGIES As String = "Strategies"
    ''' <summary>
    ''' The strategy a new profile votes with: double tops and bottoms at pivot sense 1.5.
    ''' </summary>
    Private Const STANDARD_STRATEGY As String = "Double Tops|VTPatternSystemsTwo70.CSystemPATDM 1 66 100 0 0 3 0"
    Private Const ALL_STRATEGIES As String = "All Strategies"
    Private Const FL_KEY_COLUMNS As String = "[Symbol] TEXT(255), [Country] TEXT(255), [ExchangeName] TEXT(255), [Type] LONG, [Name] TEXT(255), [Group] TEXT(255)"
    Private Const PATTERN_STATS_COLUMNS As String = "[Symbol] TEXT(255), [Country] TEXT(255), [Exchange] TEXT(255), [SymbolType] LONG, [Periodicity] LONG, " _
        & "[Compression] LONG, [PName] TEXT(255), [PAT] TEXT(255), [STR] LONG, [PD] LONG, [Date] DATETIME"
    ''' <summary>
    ''' The focus-list columns of a timeframe, after its prefix (CPeriod.FieldPrefix), and their
    ''' types: the signal fields of CAnalyze.SetFieldsForSignals and the pattern fields of
    ''' CAnalyze.UpdateSymbolPatternStatsFL.
    ''' </summary>
    Private Shared ReadOnly masFLColumns() As String = {"Signal", "Adv", "Strategy", "GSig", "GSigCount", "PName", "PAT", "STR", "PD"}
    Private Shared ReadOnly masFLTypes() As String = {"LONG", "LONG", "TEXT(255)", "LONG", "DOUBLE", "TEXT(255)", "TEXT(255)", "LONG", "LONG"}
    ''' <summary>
    ''' The position columns of FocusList, which a broker's open position of the symbol fills
    ''' (IOTUtility.SetFLPositionValue): the quantity held (negative when short), its current price
    ''' and the date of its last trade.
    ''' </summary>
    Friend Shared ReadOnly masFLPositionColumns() As String = {"Position", "PositionPrice", "PositionDate"}
    Private Shared ReadOnly masFLPositionTypes() As String = {"DOUBLE", "DOUBLE", "DATETIME"}

    ''' <summary>
    ''' The folder of the profiles, Profiles under the program's folder; the core sets it at start.
    ''' </summary>
    Friend Shared Property Folder As String

    Private msName As String
    Private moIni As CIni
    Private moDB As DAO.Database
    Private mnProfileMode As enuProfileMode
    Private mdMarketDate As Date
    Private mbFixedMarketDate As Boolean
    Private mbAnalyzeFormingBars As Boolean
    Private mbAnalyzePriorBarCompletion As Boolean
    Private mnSecondsPriorBarCompletion As Integer
    Private mbEnableDataForReports As Boolean
    Private ReadOnly manPeriodicity As New Generic.List(Of enuPeriodicity)
    Private ReadOnly manCompression As New Generic.List(Of Short)
    Private ReadOnly manNumBars As New Generic.List(Of Integer)
    Private ReadOnly mcolFLFields As New Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Friend Shared Function PathOf(ByVal sName As String) As String
        Return Path.Combine(Folder, sName & EXTENSION)
    End Function

    ''' <summary>
    ''' Makes the profile database sPath (the settings table makes the file) with its settings and
    ''' one timeframe, and opens it.
    ''' </summary>
    Friend Shared Function Create(ByVal sPath As String, ByVal nProfileMode As enuProfileMode, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) As CProfile
        Directory.CreateDirectory(Path.GetDirectoryName(sPath))
        Using oIni As New CIni(sPath, INI_TABLE)
            oIni.SaveData(INI_SECTION_PROFILE, "Mode", CInt(nProfileMode))
            oIni.SaveData(INI_SECTION_TIMEFRAMES, "Count", 1)
            oIni.SaveData(INI_SECTION_TIMEFRAMES, "1", String.Join(",", CInt(nPeriodicity), nCompression, nNumBars))
            oIni.SaveData(INI_SECTION_STRATEGIES, "Count", 1)
            oIni.SaveData(INI_SECTION_STRATEGIES, "1", STANDARD_STRATEGY)
        End Using
        Return Open(sPath)
    End Function

    ''' <summary>
    ''' Opens the profile database sPath: reads its settings, timeframes and strategies, and makes
    ''' the tables it lacks (those of strategies added since it was made take the symbols of
    ''' FocusList).
    ''' </summary>
    Friend Shared Function Open(ByVal sPath As String) As CProfile
        Dim oProfile As New CProfile

        oProfile.msName = Path.GetFileNameWithoutExtension(sPath)
        oProfile.moDB = New DAO.DBEngine().OpenDatabase(sPath)
        oProfile.moIni = New CIni(sPath, INI_TABLE)
        oProfile.ReadSettings()
        oProfile.LoadStrategies()
        oProfile.CreateTables()
        Return oProfile
    End Function

    Private Sub ReadSettings()
        mnProfileMode = CType(moIni.LoadData(INI_SECTION_PROFILE, "Mode", CInt(enuProfileMode.enuRT)), enuProfileMode)
        mdMarketDate = moIni.LoadData(INI_SECTION_PROFILE, "Market Date", Today)
        mbFixedMarketDate = moIni.LoadData(INI_SECTION_PROFILE, "Fixed Market Date", False)
        mbAnalyzeFormingBars = moIni.LoadData(INI_SECTION_PROFILE, "Analyze Forming Bars", False)
        mbAnalyzePriorBarCompletion = moIni.LoadData(INI_SECTION_PROFILE, "Analyze Prior Bar Completion", False)
        mnSecondsPriorBarCompletion = moIni.LoadData(INI_SECTION_PROFILE, "Seconds Prior Bar Completion", 30)
        mbEnableDataForReports = moIni.LoadData(INI_SECTION_PROFILE, "Enable Data For Reports", False)

        For j As Integer = 1 To moIni.LoadData(INI_SECTION_TIMEFRAMES, "Count", 0)
            Dim asPC() As String = moIni.LoadData(INI_SECTION_TIMEFRAMES, CStr(j), String.Empty).Split(","c)
            manPeriodicity.Add(CType(CInt(asPC(0)), enuPeriodicity))
            manCompression.Add(CShort(asPC(1)))
            manNumBars.Add(CInt(asPC(2)))
            For Each sColumn As String In masFLColumns
                mcolFLFields.Add(CPeriod.FieldPrefix(manPeriodicity(j - 1), manCompression(j - 1)) & sColumn)
            Next sColumn
        Next j
    End Sub

    ''' <summary>
    ''' Loads the profile's strategies into the strategy manager, each on the profile's
    ''' timeframes: items "1".. of the Strategies section, each "name|ProgID p1 p2 ...;ProgID ...",
    ''' the trading systems that vote in it with their parameters.
    ''' </summary>
    Private Sub LoadStrategies()
        Dim aoPeriods As New Generic.List(Of CPeriod)
        For j As Integer = 0 To manPeriodicity.Count - 1
            Dim oPeriod As New CPeriod
            oPeriod.Initialize(manPeriodicity(j), manCompression(j))
            aoPeriods.Add(oPeriod)
        Next j
        VTProcess70.goVote.Clear()
        For j As Integer = 1 To moIni.LoadData(INI_SECTION_STRATEGIES, "Count", 0)
            Dim asStrategy() As String = moIni.LoadData(INI_SECTION_STRATEGIES, CStr(j), String.Empty).Split("|"c)
            Dim aoSystems As New Generic.List(Of CSystemBase)
            For Each sSystem As String In asStrategy(1).Split(";"c)
                Dim asWords() As String = sSystem.Trim.Split(" "c)
                Dim oSystem As CSystemBase = CType(CreateObject(asWords(0)), CSystemBase)
                oSystem.NumParameters = asWords.Length - 1
                For k As Integer = 1 To asWords.Length - 1
                    oSystem.ParameterValue(k - 1) = Single.Parse(asWords(k), Globalization.CultureInfo.InvariantCulture)
                Next k
                aoSystems.Add(oSystem)
            Next sSystem
            VTProcess70.goVote.AddStrategy(asStrategy(0), aoSystems.ToArray, aoPeriods.ToArray)
        Next j
    End Sub

    Private Sub CreateTables()
        Dim sColumns As String = FL_KEY_COLUMNS

        For j As Integer = 0 To manPeriodicity.Count - 1
            For k As Integer = 0 To masFLColumns.Length - 1
                sColumns &= ", [" & CPeriod.FieldPrefix(manPeriodicity(j), manCompression(j)) & masFLColumns(k) & "] " & masFLTypes(k)
            Next k
        Next j
        CreateTable(FOCUS_LIST, sColumns, False)
        For k As Integer = 0 To masFLPositionColumns.Length - 1
            AddColumn(FOCUS_LIST, masFLPositionColumns(k), masFLPositionTypes(k))
        Next k
        For j As Integer = 0 To VTProcess70.goVote.NumStrategies - 1
            CreateTable(FOCUS_LIST & "_" & VTProcess70.goVote.Strategy(j), sColumns, True)
        Next j
        CreateTable(FOCUS_LIST & "_" & ALL_STRATEGIES, sColumns, True)
        For nStrength As Integer = enuPatternPower.enuPatternPowerOff To enuPatternPower.enuPatternPower5
            CreateTable(VTProcess70.PAT_STATS_TABLE & nStrength, PATTERN_STATS_COLUMNS, False)
        Next nStrength
    End Sub

    ''' <summary>
    ''' Makes table sTable unless it exists; with bCopySymbols it takes the symbols of FocusList.
    ''' </summary>
    Private Sub CreateTable(ByVal sTable As String, ByVal sColumns As String, ByVal bCopySymbols As Boolean)
        sTable = "[" & SQLFixup(sTable) & "]"
        Try
            moDB.OpenRecordset("SELECT * FROM " & sTable & " WHERE 1 = 0").Close()
        Catch ex As Exception
            moDB.Execute("CREATE TABLE " & sTable & " (" & sColumns & ")", DAO.RecordsetOptionEnum.dbFailOnError)
            If bCopySymbols Then
                moDB.Execute("INSERT INTO " & sTable & " ([Symbol], [Country], [ExchangeName], [Type], [Name], [Group]) " _
                    & "SELECT [Symbol], [Country], [ExchangeName], [Type], [Name], [Group] FROM [" & FOCUS_LIST & "]", DAO.RecordsetOptionEnum.dbFailOnError)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds a symbol to the profile: a row in each focus-list table.
    ''' </summary>
    Friend Sub AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sGroup As String)
        Dim asTables As New Generic.List(Of String) From {FOCUS_LIST, FOCUS_LIST & "_" & ALL_STRATEGIES}

        For j As Integer = 0 To VTProcess70.goVote.NumStrategies - 1
            asTables.Add(FOCUS_LIST & "_" & VTProcess70.goVote.Strategy(j))
        Next j
        For Each sTable As String In asTables
            Dim qdf As DAO.QueryDef = moDB.CreateQueryDef("", "PARAMETERS parSymbol Text ( 255 ), parCountry Text ( 255 ), parExchange Text ( 255 ), parType Long, " _
                & "parName Text ( 255 ), parGroup Text ( 255 ); INSERT INTO [" & SQLFixup(sTable) & "] ([Symbol], [Country], [ExchangeName], [Type], [Name], [Group]) " _
                & "VALUES (parSymbol, parCountry, parExchange, parType, parName, parGroup)")
            qdf.Parameters("parSymbol").Value = sSymbol
            qdf.Parameters("parCountry").Value = sCountry
            qdf.Parameters("parExchange").Value = sExchange
            qdf.Parameters("parType").Value = CInt(nSymbolType)
            qdf.Parameters("parName").Value = sName
            qdf.Parameters("parGroup").Value = sGroup
            qdf.Execute(DAO.RecordsetOptionEnum.dbFailOnError)
        Next sTable
    End Sub

    ''' <summary>
    ''' Adds column sColumn of type sType to table sTable unless it has it (a profile made before
    ''' the column was).
    ''' </summary>
    Private Sub AddColumn(ByVal sTable As String, ByVal sColumn As String, ByVal sType As String)
        Try
            moDB.OpenRecordset("SELECT [" & sColumn & "] FROM [" & SQLFixup(sTable) & "] WHERE 1 = 0").Close()
        Catch ex As Exception
            moDB.Execute("ALTER TABLE [" & SQLFixup(sTable) & "] ADD COLUMN [" & sColumn & "] " & sType, DAO.RecordsetOptionEnum.dbFailOnError)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a position on the FocusList rows of the symbol: fQuantity held at dPrice, last traded
    ''' on dLastTrade; a quantity of 0 clears them.
    ''' </summary>
    Friend Sub SetPosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dLastTrade As Date)
        Dim qdf As DAO.QueryDef = moDB.CreateQueryDef("", "PARAMETERS parSymbol Text ( 255 ), parCountry Text ( 255 ), parQuantity Double, parPrice Double, parDate DateTime; " _
            & "UPDATE [" & FOCUS_LIST & "] SET [Position] = parQuantity, [PositionPrice] = parPrice, [PositionDate] = parDate WHERE [Symbol] = parSymbol AND [Country] = parCountry")
        qdf.Parameters("parSymbol").Value = sSymbol
        qdf.Parameters("parCountry").Value = sCountry
        qdf.Parameters("parQuantity").Value = If(fQuantity = 0, Nothing, CObj(CDbl(fQuantity)))
        qdf.Parameters("parPrice").Value = If(fQuantity = 0, Nothing, CObj(dPrice))
        qdf.Parameters("parDate").Value = If(fQuantity = 0, Nothing, CObj(dLastTrade))
        qdf.Execute(DAO.RecordsetOptionEnum.dbFailOnError)
    End Sub

    ''' <summary>
    ''' Clears the positions FocusList shows.
    ''' </summary>
    Friend Sub ClearPositions()
        moDB.Execute("UPDATE [" & FOCUS_LIST & "] SET [Position] = Null, [PositionPrice] = Null, [PositionDate] = Null", DAO.RecordsetOptionEnum.dbFailOnError)
    End Sub

    ''' <summary>
    ''' Closes the settings and the database.
    ''' </summary>
    Friend Sub Close()
        moIni.Dispose()
        moDB.Close()
    End Sub

    Friend ReadOnly Property Database() As DAO.Database
        Get
            Return moDB
        End Get
    End Property

    Friend ReadOnly Property Ini() As CIni
        Get
            Return moIni
        End Get
    End Property

    Friend ReadOnly Property NumPCS() As Integer
        Get
            Return manPeriodicity.Count
        End Get
    End Property

    ''' <summary>
    ''' Timeframe nIndex and the bars each symbol loads of it.
    ''' </summary>
    Friend Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef nNumBars As Integer)
        nPeriodicity = manPeriodicity(nIndex)
        nCompression = manCompression(nIndex)
        nNumBars = manNumBars(nIndex)
    End Sub

#Region " Read by the process library and the globals "

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property ProfileMode() As enuProfileMode
        Get
            Return mnProfileMode
        End Get
    End Property

    Public ReadOnly Property IsEODProfile() As Boolean
        Get
            Return mnProfileMode = enuProfileMode.enuEOD
        End Get
    End Property

    ''' <summary>
    ''' The date the profile's analysis takes as today when FixedMarketDate is set, and always in
    ''' a test profile.
    ''' </summary>
    Public ReadOnly Property MarketDate() As Date
        Get
            Return mdMarketDate
        End Get
    End Property

    Public ReadOnly Property FixedMarketDate() As Boolean
        Get
            Return mbFixedMarketDate
        End Get
    End Property

    Public ReadOnly Property AnalyzeFormingBars() As Boolean
        Get
            Return mbAnalyzeFormingBars
        End Get
    End Property

    Public ReadOnly Property AnalyzePriorBarCompletion() As Boolean
        Get
            Return mbAnalyzePriorBarCompletion
        End Get
    End Property

    Public ReadOnly Property SecondsPriorBarCompletion() As Integer
        Get
            Return mnSecondsPriorBarCompletion
        End Get
    End Property

    Public ReadOnly Property EnableDataForReports() As Boolean
        Get
            Return mbEnableDataForReports
        End Get
    End Property

    ''' <summary>
    ''' The profile keeps each strategy's signals in its own FocusList_&lt;strategy&gt; table and
    ''' has no table of all strategies' signals side by side, so there is no master query:
    ''' Nothing has CAnalyze write each strategy's table.
    ''' </summary>
    Public Function Get_MasterStrategyQuery(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oSignals As INSVotingSignals) As DAO.QueryDef
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether a symbol field is a timeframe column of FocusList, which CSymbol writes to the
    ''' symbol's row.
    ''' </summary>
    Public Function IsFocusListField(ByVal sField As String) As Boolean
        Return mcolFLFields.Contains(sField)
    End Function

#End Region

End Class
