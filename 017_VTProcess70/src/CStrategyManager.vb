Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70
Imports VTVotingEngine70

''' <summary>
''' The strategies the analysis votes with, the trading systems that vote in each, the timeframes
''' (periods) it runs on and which of them each strategy is enabled for, and the strategy whose
''' signals are shown. As the analysis' strategy block it runs the strategies over a DP (Analyze).
''' </summary>
Public Class CStrategyManager
    Implements INSStrategyBlock

    Private masStrategies As New List(Of String)
    Private maoPeriods As New List(Of CPeriod)
    Private mcolTimeFrames As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
    Private mcolSystems As New Dictionary(Of String, CSystemBase())(StringComparer.OrdinalIgnoreCase)
    Private msSymbol As String = ""

    ''' <summary>
    ''' The strategy whose signals the watchlists and the map show; empty when none is chosen.
    ''' </summary>
    Public Property BestStrategy As String = ""

    Public ReadOnly Property NumStrategies() As Integer
        Get
            Return masStrategies.Count
        End Get
    End Property

    Public ReadOnly Property Strategy(ByVal nIndex As Integer) As String
        Get
            Return masStrategies(nIndex)
        End Get
    End Property

    Public ReadOnly Property NumPeriods() As Integer
        Get
            Return maoPeriods.Count
        End Get
    End Property

    Public ReadOnly Property Period(ByVal nIndex As Integer) As CPeriod
        Get
            Return maoPeriods(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Names compare without regard to case.
    ''' </summary>
    Public Function StrategyLoaded(ByVal sStrategy As String) As Boolean
        Return mcolTimeFrames.ContainsKey(If(sStrategy, ""))
    End Function

    Public Function IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
        Dim asKeys As List(Of String) = Nothing
        Return mcolTimeFrames.TryGetValue(If(sStrategy, ""), asKeys) AndAlso asKeys.Contains(CPeriod.FieldPrefix(nPeriodicity, nCompression))
    End Function

    ''' <summary>
    ''' Loads a strategy enabled for the given timeframes; a timeframe not yet among the periods is
    ''' added to them. Loading a strategy again replaces its timeframes. A strategy loaded so has
    ''' no trading systems and votes nothing.
    ''' </summary>
    Public Sub AddStrategy(ByVal sStrategy As String, ByVal ParamArray aoPeriods() As CPeriod)
        AddStrategy(sStrategy, New CSystemBase() {}, aoPeriods)
    End Sub

    ''' <summary>
    ''' Unloads every strategy and timeframe (a profile being opened loads its own).
    ''' </summary>
    Public Sub Clear()
        masStrategies.Clear()
        maoPeriods.Clear()
        mcolTimeFrames.Clear()
        mcolSystems.Clear()
    End Sub

    ''' <summary>
    ''' As AddStrategy, with the trading systems that vote in the strategy, their parameters set.
    ''' </summary>
    Public Sub AddStrategy(ByVal sStrategy As String, ByVal aoSystems() As CSystemBase, ByVal ParamArray aoPeriods() As CPeriod)
        Dim asKeys As New List(Of String)
        For Each oPeriod As CPeriod In aoPeriods
            Dim sKey As String = CPeriod.FieldPrefix(oPeriod.Periodicity, oPeriod.Compression)
            asKeys.Add(sKey)
            If Not maoPeriods.Exists(Function(o) CPeriod.FieldPrefix(o.Periodicity, o.Compression) = sKey) Then maoPeriods.Add(oPeriod)
        Next
        If Not mcolTimeFrames.ContainsKey(sStrategy) Then masStrategies.Add(sStrategy)
        mcolTimeFrames(sStrategy) = asKeys
        mcolSystems(sStrategy) = aoSystems
    End Sub

#Region "INSStrategyBlock"

    ''' <summary>
    ''' Runs each trading system of each strategy enabled for the timeframe over records lStartRec
    ''' on of oDP, each system's position on every record (CSignals.Positions) a track of the
    ''' strategy's signals and of the signals of all strategies, and votes each (CVotingSignals.Vote)
    ''' with its statistics at the last record. oVotedSignals gets the signals of all strategies,
    ''' those of each strategy with systems as its child signals.
    ''' </summary>
    Private Sub Analyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByRef oVotedSignals As INSVotingSignals) Implements INSStrategyBlock.Analyze
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oAll As New CVotingSignals(ALLSTRATEGIES)
            Dim anRec() As Integer = Enumerable.Range(0, oDP.NumRec).ToArray

            msSymbol = oDP.Symbol
            oAll.SetSymbol(oDP.Symbol)
            oAll.SetCountry(oDP.Country)
            oAll.SetExchange(oDP.Exchange)
            oAll.SetSymbolType(oDP.SymbolType)
            For Each sStrategy As String In masStrategies
                If mcolSystems(sStrategy).Length > 0 AndAlso IsTimeFrameEnabledForStrategy(sStrategy, nPeriodicity, nCompression) Then
                    Dim oStrategy As New CVotingSignals(sStrategy)
                    For Each oSystem As CSystemBase In mcolSystems(sStrategy)
                        Dim oSignals As New CSignals
                        oSystem.CreateSignals(lStartRec, lStartRec + lNumRec - 1, CType(oDP, CNSDPBase), oSignals, goIndiLib)
                        Dim anSig() As Integer = oSignals.Positions(oDP.NumRec)
                        oStrategy.AddSystem(nPeriodicity, nCompression, oSystem.ShortName, True, False, 0, anSig.Length, anSig, anRec)
                        oAll.AddSystem(nPeriodicity, nCompression, oSystem.ShortName, True, False, 0, anSig.Length, anSig, anRec)
                    Next
                    oStrategy.Vote(nPeriodicity, nCompression, oDP.NumRec)
                    oStrategy.CalcVotedStatistics(oDP, oSymbol, Nothing, nPeriodicity, nCompression, oDP.NumRec - 1, lStartRec, lNumRec, 0, 0, False, tSettings)
                    oAll.AddChildSignals(oStrategy)
                End If
            Next
            oAll.Vote(nPeriodicity, nCompression, oDP.NumRec)
            oAll.CalcVotedStatistics(oDP, oSymbol, Nothing, nPeriodicity, nCompression, oDP.NumRec - 1, lStartRec, lNumRec, 0, 0, True, tSettings)
            oVotedSignals = oAll
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The block is the strategies as AddStrategy loaded them: it keeps no settings of its own to
    ''' load, edit, save or delete, no timeframes but its strategies', and it neither draws, answers
    ''' clicks nor keeps stops, orders or parameters of its own.
    ''' </summary>
    Private Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String) Implements INSStrategyBlock.LoadSettings
    End Sub

    Private Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection) Implements INSStrategyBlock.LoadSettings
    End Sub

    Private Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean) Implements INSStrategyBlock.SaveSettings
    End Sub

    Private Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean Implements INSStrategyBlock.EditSettings
        Return False
    End Function

    Private Sub DeleteSettings(ByVal sPath As String) Implements INSStrategyBlock.DeleteSettings
    End Sub

    Private Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short) Implements INSStrategyBlock.SetTimeFrames
    End Sub

    Private Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String) Implements INSStrategyBlock.ClickVote
    End Sub

    Private Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType) Implements INSStrategyBlock.ClickTrack
    End Sub

    Private Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings) Implements INSStrategyBlock.Plot
    End Sub

    Private Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo) Implements INSStrategyBlock.GetCurrentStops
    End Sub

    Private Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single() Implements INSStrategyBlock.GetParametersOfRightClickedItem
        bValidParams = False
        Return New Single() {}
    End Function

    Private Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As DateTime, ByRef dEntryDate As DateTime, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single) As Boolean Implements INSStrategyBlock.CurrentOrderDetails
        Return False
    End Function

    Private Function Name() As String Implements INSStrategyBlock.Name
        Return ALLSTRATEGIES
    End Function

    Private Property UniqueID() As String = ALLSTRATEGIES Implements INSStrategyBlock.UniqueID

    ''' <summary>
    ''' The symbol of the DP analysed last.
    ''' </summary>
    Private ReadOnly Property Symbol() As String Implements INSStrategyBlock.Symbol
        Get
            Return msSymbol
        End Get
    End Property

    ''' <summary>
    ''' The block runs on the periods of all its strategies, not on one timeframe.
    ''' </summary>
    Private ReadOnly Property Timeframe() As Integer Implements INSStrategyBlock.Timeframe
        Get
            Return 0
        End Get
    End Property

    Private ReadOnly Property Dirty() As Boolean Implements INSStrategyBlock.Dirty
        Get
            Return False
        End Get
    End Property

    Private Function Description() As String Implements INSStrategyBlock.Description
        Return String.Join(", ", masStrategies)
    End Function

    Private Function LongDescription() As String Implements INSStrategyBlock.LongDescription
        Return Description()
    End Function

    Private ReadOnly Property HasVote() As Boolean Implements INSStrategyBlock.HasVote
        Get
            Return mcolSystems.Values.Any(Function(ao) ao.Length > 0)
        End Get
    End Property

    Private ReadOnly Property HasTracks() As Boolean Implements INSStrategyBlock.HasTracks
        Get
            Return HasVote
        End Get
    End Property

    Private ReadOnly Property HasFilters() As Boolean Implements INSStrategyBlock.HasFilters
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property AcceptsMultipleConnections() As Boolean Implements INSStrategyBlock.AcceptsMultipleConnections
        Get
            Return False
        End Get
    End Property

    Private ReadOnly Property Trainable() As enuAITrain Implements INSStrategyBlock.Trainable
        Get
            Return enuAITrain.enuAITrainNone
        End Get
    End Property

    Private ReadOnly Property SettingsDate() As Date Implements INSStrategyBlock.SettingsDate
        Get
            Return Nothing
        End Get
    End Property

    Private Function MechanicalExits() As Boolean Implements INSStrategyBlock.MechanicalExits
        Return False
    End Function

    Private Function NoOptimization() As Boolean Implements INSStrategyBlock.NoOptimization
        Return True
    End Function

#End Region

End Class
