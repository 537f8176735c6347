Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTUtility70

''' <summary>
''' The world of the open profile: its name and mode (end-of-day, real-time or test), which the
''' symbols' data reads to know how to load; its timeframes; its symbols by group, each with its
''' data, which this world listens to, and its analysis, which it asks for when the data of an
''' analysed timeframe changes. The world made before a profile opens has no symbols.
''' </summary>
Public Class CWorld
    Implements IWorld
    Implements IOTDataNotify

    Private Const INI_SECTION_ANALYZE As String = "Analyze"

    ''' <summary>
    ''' A symbol of the world: its data and its analysis.
    ''' </summary>
    Private Class CWorldSymbol
        Public oData As VTProcess70.CRTData
        Public oAnalyze As VTProcess70.CAnalyze
    End Class

    Private msName As String
    Private ReadOnly mnProfileMode As enuProfileMode
    Private ReadOnly moProfile As CProfile
    Private ReadOnly mcolSymbols As New Generic.List(Of CWorldSymbol)
    Private ReadOnly mcolGroups As New Generic.Dictionary(Of String, VTProcess70.CRTData)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly mcolNotJoined As New Generic.HashSet(Of String)

    Public Sub New(ByVal sName As String, ByVal nProfileMode As enuProfileMode)
        msName = sName
        mnProfileMode = nProfileMode
    End Sub

    Friend Sub New(ByVal oProfile As CProfile)
        Me.New(oProfile.Name, oProfile.ProfileMode)
        moProfile = oProfile
    End Sub

    ''' <summary>
    ''' Takes the profile's symbols: each one's data loads the profile's timeframes and starts
    ''' its real-time updates; each timeframe loaded tells that its bars changed (NotifyChange),
    ''' so it is analysed once.
    ''' </summary>
    Friend Sub Load()
        Dim rs As DAO.Recordset = moProfile.Database.OpenRecordset(CProfile.FOCUS_LIST)
        Do While Not rs.EOF
            AddSymbol(CStr(rs.Fields("Symbol").Value), CStr(rs.Fields("Country").Value), CStr(rs.Fields("ExchangeName").Value), CType(rs.Fields("Type").Value, enuSymbolType), CStr(rs.Fields("Name").Value), CStr(rs.Fields("Group").Value))
            rs.MoveNext()
        Loop
        rs.Close()

        For Each oSymbol As CWorldSymbol In mcolSymbols
            Dim nPeriodicity As enuPeriodicity, nCompression As Short, nNumBars As Integer
            For j As Integer = 0 To moProfile.NumPCS - 1
                moProfile.PCByIndex(j, nPeriodicity, nCompression, nNumBars)
                oSymbol.oData.AddPCToLoad(nPeriodicity, nCompression, nNumBars)
            Next j
            oSymbol.oData.LoadData(String.Empty, 0)
            oSymbol.oData.StartRT(True)
        Next oSymbol
    End Sub

    Private Sub AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sName As String, ByVal sGroup As String)
        Dim oSymbol As New CWorldSymbol

        oSymbol.oData = VTProcess70.goDataServer.GetReferenceVT(sSymbol, sName, sCountry, sExchange, sGroup, nSymbolType, False, False, Me)
        oSymbol.oAnalyze = VTProcess70.goAnalyzeServer.GetReference(sSymbol, sCountry, sExchange, nSymbolType, Nothing)
        oSymbol.oAnalyze.GetDataObject(sGroup)
        mcolSymbols.Add(oSymbol)
        If Not mcolGroups.ContainsKey(sGroup) Then
            mcolGroups.Add(sGroup, VTProcess70.goDataServer.GetReferenceVT(sGroup, sGroup, String.Empty, String.Empty, sGroup, enuSymbolType.enuSymbolTypeGroup, False, False, Nothing))
        End If
    End Sub

    ''' <summary>
    ''' Gives back the symbols' analyses and data and the groups' data.
    ''' </summary>
    Friend Sub Free()
        For Each oSymbol As CWorldSymbol In mcolSymbols
            VTProcess70.goAnalyzeServer.FreeReference(oSymbol.oAnalyze, Nothing)
            VTProcess70.goDataServer.FreeReference(oSymbol.oData, Me)
        Next oSymbol
        For Each oGroup As VTProcess70.CRTData In mcolGroups.Values
            VTProcess70.goDataServer.FreeReference(oGroup, Nothing)
        Next oGroup
        mcolSymbols.Clear()
        mcolGroups.Clear()
    End Sub

    ''' <summary>
    ''' The symbols, in the order of the profile's focus list: NumSymbols of them, each with its
    ''' data (symbol, name, country, exchange, group, type, bars) and its analysis (signals).
    ''' </summary>
    Public ReadOnly Property NumSymbols() As Integer
        Get
            Return mcolSymbols.Count
        End Get
    End Property

    Public Function SymbolData(ByVal nIndex As Integer) As VTProcess70.CRTData
        Return mcolSymbols(nIndex).oData
    End Function

    Public Function SymbolAnalysis(ByVal nIndex As Integer) As VTProcess70.CAnalyze
        Return mcolSymbols(nIndex).oAnalyze
    End Function

    Public Property Name() As String Implements IWorld.Name
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    Public ReadOnly Property ProfileMode() As enuProfileMode Implements IWorld.ProfileMode
        Get
            Return mnProfileMode
        End Get
    End Property

    Public ReadOnly Property IsEODProfile() As Boolean Implements IWorld.IsEODProfile
        Get
            Return mnProfileMode = enuProfileMode.enuEOD
        End Get
    End Property

    Public ReadOnly Property IsRTProfile() As Boolean Implements IWorld.IsRTProfile
        Get
            Return mnProfileMode = enuProfileMode.enuRT
        End Get
    End Property

    Public ReadOnly Property IsTestProfile() As Boolean Implements IWorld.IsTestProfile
        Get
            Return mnProfileMode = enuProfileMode.enuTest
        End Get
    End Property

#Region " Timeframes and analysis "

    Public ReadOnly Property NumPCS() As Integer Implements IWorld.NumPCS
        Get
            Return If(moProfile Is Nothing, 0, moProfile.NumPCS)
        End Get
    End Property

    ''' <summary>
    ''' Timeframe nIndex; each is analysed for strategies and patterns.
    ''' </summary>
    Public Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean) Implements IWorld.PCByIndex
        moProfile.PCByIndex(nIndex, nPeriodicity, nCompression, 0)
        bAnalyzeStrategies = True
        bAnalyzePatterns = True
    End Sub

    Public Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IWorld.PCAnalyzed
        Dim nPCPeriodicity As enuPeriodicity, nPCCompression As Short
        For j As Integer = 0 To NumPCS - 1
            PCByIndex(j, nPCPeriodicity, nPCCompression, False, False)
            If nPCPeriodicity = nPeriodicity AndAlso nPCCompression = nCompression Then Return True
        Next j
        Return False
    End Function

    ''' <summary>
    ''' The shortest timeframe analysed.
    ''' </summary>
    Public ReadOnly Property MinPeriodicity() As enuPeriodicity Implements IWorld.MinPeriodicity
        Get
            Return MinPeriod().Periodicity
        End Get
    End Property

    Public ReadOnly Property MinCompression() As Short Implements IWorld.MinCompression
        Get
            Return MinPeriod().Compression
        End Get
    End Property

    Private Function MinPeriod() As CPeriod
        Dim oMin As New CPeriod
        Dim oPeriod As New CPeriod
        Dim nPeriodicity As enuPeriodicity, nCompression As Short
        For j As Integer = 0 To NumPCS - 1
            PCByIndex(j, nPeriodicity, nCompression, False, False)
            oPeriod.Initialize(nPeriodicity, nCompression)
            If j = 0 OrElse oPeriod.Compare(oPeriod, oMin) < 0 Then oMin.Initialize(nPeriodicity, nCompression)
        Next j
        Return oMin
    End Function

    ''' <summary>
    ''' The analysis settings of the profile (its INI section Analyze): a backtest of "Backtest
    ''' Bars" bars ending at today's trade date of oTP, statistics at the last bar, the profile's
    ''' market date. False with no profile open.
    ''' </summary>
    Public Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean Implements IWorld.GetAnalyzeSettings
        If moProfile Is Nothing Then Return False
        tSettings = New TypeAnalyzeSettings
        tSettings.bFixedMarketDate = moProfile.FixedMarketDate
        tSettings.dMarketDate = moProfile.MarketDate
        tSettings.bStatsAtLastBar = True
        tSettings.bFloatingBacktest = True
        tSettings.nLenBT = moProfile.Ini.LoadData(INI_SECTION_ANALYZE, "Backtest Bars", 250)
        tSettings.dBTEndDate = If(oTP Is Nothing, goGlobals.OT_Now, oTP.MakeTradeDate(goGlobals.OT_Now))
        tSettings.nUpdatePeriodicity = nMinPeriodicity
        tSettings.nUpdateCompression = nMinCompression
        Return True
    End Function

#End Region

#Region " Groups and symbols "

    Public Function GroupExists(ByVal sGroup As String) As Boolean Implements IWorld.GroupExists
        Return mcolGroups.ContainsKey(sGroup)
    End Function

    ''' <summary>
    ''' The group's data: symbol and group its name, type enuSymbolTypeGroup. Nothing for a group
    ''' the world does not hold.
    ''' </summary>
    Public Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData Implements IWorld.GetRTDataGroup
        Dim oGroup As VTProcess70.CRTData = Nothing
        mcolGroups.TryGetValue(sGroup, oGroup)
        Return oGroup
    End Function

    ''' <summary>
    ''' Finds a symbol of the world by its symbol (without regard to case).
    ''' </summary>
    Public Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean Implements IWorld.FindSymbolEx
        Dim oSymbol As CWorldSymbol = mcolSymbols.Find(Function(o) String.Equals(o.oData.Symbol, sSymbol, StringComparison.OrdinalIgnoreCase))
        If oSymbol Is Nothing Then Return False
        sBaseSymbol = oSymbol.oData.Symbol
        sName = oSymbol.oData.Name
        sCountry = oSymbol.oData.Country
        sExchange = oSymbol.oData.Exchange
        sGroup = oSymbol.oData.Group
        nSymbolType = oSymbol.oData.SymbolType
        Return True
    End Function

    ''' <summary>
    ''' The 3-D world is not rebuilt; the focus list is the world's view, and it is refreshed.
    ''' </summary>
    Public Sub UpdateWorld(ByVal bForced As Boolean) Implements IWorld.UpdateWorld
        VTProcess70.goOTProcessCallback.FLRefresh()
    End Sub

    ''' <summary>
    ''' Each symbol's analysis tells its listeners of its signals, so that the plots shown of them
    ''' are drawn again.
    ''' </summary>
    Public Sub UpdatePlots() Implements IWorld.UpdatePlots
        For Each oSymbol As CWorldSymbol In mcolSymbols
            oSymbol.oAnalyze.NotifyClients()
        Next oSymbol
    End Sub

    ''' <summary>
    ''' Runs the symbols through the map's transform: each symbol's geometry takes the current
    ''' signal of its analysis in the transform's timeframe, coloured by that signal.
    ''' </summary>
    Public Sub Transform() Implements IWorld.Transform
        Dim nSignal As Integer

        For Each oSymbol As CWorldSymbol In mcolSymbols
            nSignal = CType(oSymbol.oAnalyze, IAnalyze).CurrentSignal(VTProcess70.goTransform.Periodicity, VTProcess70.goTransform.Compression)
            oSymbol.oAnalyze.Geometry.SetSignalData(nSignal, VTProcess70.goTransform.SignalColor(nSignal))
        Next oSymbol
    End Sub

#End Region

#Region " IOTDataNotify "

    ''' <summary>
    ''' A symbol's data of an analysed timeframe changed: its analysis of that timeframe is asked for.
    ''' </summary>
    Private Sub AnalyzeSymbol(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        If Not PCAnalyzed(nPeriodicity, nCompression) Then Exit Sub
        Dim oSymbol As CWorldSymbol = mcolSymbols.Find(Function(o) o.oData Is oRTData)
        If Not oSymbol Is Nothing Then VTProcess70.goOTProcessCallback.QueueAnalysis(oSymbol.oAnalyze, nPeriodicity, nCompression)
    End Sub

    Private Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer) Implements IOTDataNotify.NotifyBars
        AnalyzeSymbol(oRTData, nPeriodicity, nCompression)
    End Sub

    Private Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTDataNotify.NotifyChange
        If nMessage = enuDataChangedType.enuRTData_DPChanged Then AnalyzeSymbol(oRTData, nPeriodicity, nCompression)
    End Sub

    Private Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean) Implements IOTDataNotify.NotifyTick
    End Sub

    Private ReadOnly Property NotifyName() As String Implements IOTDataNotify.Name
        Get
            Return "World"
        End Get
    End Property

    Private ReadOnly Property IsChart() As Boolean Implements IOTDataNotify.IsChart
        Get
            Return False
        End Get
    End Property

#End Region

#Region " Not joined yet "

    Private Sub NotJoined(ByVal sMember As String)
        SyncLock mcolNotJoined
            If Not mcolNotJoined.Add(sMember) Then Exit Sub
        End SyncLock
        modOTError.Log("CWorld.{0}: not joined yet", sMember)
    End Sub

    Public Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IWorld.ClickVote
        NotJoined("ClickVote")
    End Sub

    Public Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IWorld.ResetDataLoadStatistics
        NotJoined("ResetDataLoadStatistics")
    End Sub

    Public Sub CheckSymbolsDataSource(ByVal sService As String) Implements IWorld.CheckSymbolsDataSource
        NotJoined("CheckSymbolsDataSource")
    End Sub

    Public Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.LoadGroupTraderSettings
        NotJoined("LoadGroupTraderSettings")
    End Sub

    Public Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.SaveGroupTraderSettings
        NotJoined("SaveGroupTraderSettings")
    End Sub
#End Region

End Class
