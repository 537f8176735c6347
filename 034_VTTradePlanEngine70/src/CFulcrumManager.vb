Imports VTBase70

''' <summary>
''' The trade plan manager's register of fulcrums (price levels that arm a plan), keyed by
''' FulcrumID. The manager puts the fulcrums of a symbol into the chart's trade plan state and
''' the chart's chevrons open a fulcrum for editing. This build has no fulcrum class and no
''' fulcrum windows, so nothing adds a fulcrum; the members no caller reaches throw.
''' </summary>
Friend Class CFulcrumManager
    Implements IFulcrumManager

    ''' <summary>
    ''' References handed in by the constructor and released by Dispose.
    ''' </summary>
    Private moClient As IBrokerClient
    Private moTradePlanManager As ITradePlanManager
    Private moOTUtility As IOTUtility
    Private moDataManager As IDataManager
    Private moAnalyzeManager As IAnalyzeManager
    Private msDBPath As String
    ''' <summary>
    ''' The register maps Integer FulcrumID keys to IFulcrum values and keeps them sorted by ID, so
    ''' every scan below runs in ascending ID order.
    ''' </summary>
    Private mcolFulcrums As New SortedList

    ''' <summary>
    ''' Friend, so only code of this assembly creates the manager; it only stores its arguments and
    ''' starts with an empty register.
    ''' </summary>
    Friend Sub New(ByVal oClient As IBrokerClient, ByVal oTradePlanManager As ITradePlanManager, ByVal oOTUtility As IOTUtility,
                   ByVal oDataManager As IDataManager, ByVal oAnalyzeManager As IAnalyzeManager, ByVal sDBPath As String)
        moClient = oClient
        moTradePlanManager = oTradePlanManager
        moOTUtility = oOTUtility
        moDataManager = oDataManager
        moAnalyzeManager = oAnalyzeManager
        msDBPath = sDBPath
    End Sub

    ''' <summary>
    ''' Empties the register and drops the held references; because it is private, callers reach it
    ''' only through the IDisposable interface.
    ''' </summary>
    Private Sub Dispose() Implements IDisposable.Dispose
        mcolFulcrums.Clear()
        moClient = Nothing
        moTradePlanManager = Nothing
        moOTUtility = Nothing
        moDataManager = Nothing
        moAnalyzeManager = Nothing
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' A linear scan of the whole register. Symbol, country and exchange must match ignoring case
    ''' (CompareMethod.Text), so "abc" matches "ABC", and the symbol type must match exactly.
    ''' Returns a new list, empty when nothing matches.
    ''' </summary>
    Private Function SymbolFulcrums(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IFulcrum)
        Dim colFulcrums As New List(Of IFulcrum)

        For Each oFulcrum As IFulcrum In mcolFulcrums.Values
            If StrComp(oFulcrum.Symbol, sSymbol, CompareMethod.Text) = 0 AndAlso StrComp(oFulcrum.Country, sCountry, CompareMethod.Text) = 0 AndAlso
               StrComp(oFulcrum.Exchange, sExchange, CompareMethod.Text) = 0 AndAlso oFulcrum.SymbolType = nSymbolType Then
                colFulcrums.Add(oFulcrum)
            End If
        Next
        Return colFulcrums
    End Function

    Private Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IFulcrumManager.ActiveFulcrumExists
        ' True as soon as one matching fulcrum is in the active state; an empty match gives False.
        Return SymbolFulcrums(sSymbol, sCountry, sExchange, nSymbolType).Exists(Function(oFulcrum As IFulcrum) oFulcrum.State = IFulcrum.enuFulcrumState.enuActive)
    End Function

    ''' <summary>
    ''' Adds the symbol's fulcrums (level, trading cushion, condition) to the chart's state.
    ''' </summary>
    Private Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState) Implements IFulcrumManager.FulcrumState
        ' tStateInfo is ByRef, so the caller's structure grows by one entry per matching fulcrum.
        ' bFulcrum is set only when at least one fulcrum is found; otherwise it keeps the caller's
        ' value.
        For Each oFulcrum As IFulcrum In SymbolFulcrums(sSymbol, sCountry, sExchange, nSymbolType)
            ' bArmed is derived from the state, so only an active fulcrum counts as armed; the
            ' levels and conditions are copied as the fulcrum reports them.
            tStateInfo.AddFulcrum(New ITradePlan.TypeTradePlanStateFulcrum With {.nID = oFulcrum.FulcrumID, .bArmed = (oFulcrum.State = IFulcrum.enuFulcrumState.enuActive),
                                  .nArmedCondition = oFulcrum.ArmedCondition, .nTradeCondition = oFulcrum.TradeCondition, .fLevel = oFulcrum.FulcrumLevel,
                                  .fUpperTradingLevel = oFulcrum.TradingUpperCushionLevel, .fLowerTradingLevel = oFulcrum.TradingLowerCushionLevel,
                                  .nPeriodicity = oFulcrum.Periodicity, .nCompression = oFulcrum.Compression})
            tStateInfo.bFulcrum = True
        Next
    End Sub

    Private Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean Implements IFulcrumManager.FulcrumLoaded
        ' A keyed lookup in the sorted register, not a scan.
        Return mcolFulcrums.ContainsKey(nFulcrumID)
    End Function

    Private Function Fulcrums() As SortedList Implements IFulcrumManager.Fulcrums
        ' Returns the register itself, not a copy: whatever a caller adds or removes changes what
        ' every other member sees.
        Return mcolFulcrums
    End Function

    Private Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean Implements IFulcrumManager.DeleteFulcrum
        ' False for an unregistered ID, so deleting the same ID a second time reports False
        ' without error.
        If Not FulcrumLoaded(nFulcrumID) Then Return False
        mcolFulcrums.Remove(nFulcrumID)
        Return True
    End Function

    Private Function ClearFulcrums() As Boolean Implements IFulcrumManager.ClearFulcrums
        ' Always succeeds, also on an empty register.
        mcolFulcrums.Clear()
        Return True
    End Function

    ''' <summary>
    ''' A chevron of a registered fulcrum asks for its editor; an unknown fulcrum gives False.
    ''' </summary>
    Private Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean Implements IFulcrumManager.EditFulcrum
        If Not FulcrumLoaded(nFulcrumID) Then Return False
        Throw New System.NotImplementedException("CFulcrumManager.EditFulcrum: no fulcrum editor window.")
    End Function

    ''' <summary>
    ''' No fulcrum editor window is ever open, so there is no edit session to close.
    ''' </summary>
    Private Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IFulcrumManager.CloseEditSession
    End Sub

    ''' <summary>
    ''' Empty like CloseEditSession, so calling it at any time has no effect.
    ''' </summary>
    Private Sub CloseAnyEditSession() Implements IFulcrumManager.CloseAnyEditSession
    End Sub

    Private Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String) Implements IFulcrumManager.AddFulcrum
        Throw New System.NotImplementedException("CFulcrumManager.AddFulcrum: not implemented.")
    End Sub

    Private Sub BringEditorToFront() Implements IFulcrumManager.BringEditorToFront
        Throw New System.NotImplementedException("CFulcrumManager.BringEditorToFront: not implemented.")
    End Sub

    Private Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean Implements IFulcrumManager.UpdateFulcrum
        Throw New System.NotImplementedException("CFulcrumManager.UpdateFulcrum: not implemented.")
    End Function

    Private Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType,
                                         ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String,
                                         ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean Implements IFulcrumManager.EditStrategyFulcrum
        Throw New System.NotImplementedException("CFulcrumManager.EditStrategyFulcrum: not implemented.")
    End Function

    Private Function InitializeFulcrum() As IFulcrum Implements IFulcrumManager.InitializeFulcrum
        Throw New System.NotImplementedException("CFulcrumManager.InitializeFulcrum: not implemented.")
    End Function

    Private Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction Implements IFulcrumManager.AnalyzeFulcrum
        Throw New System.NotImplementedException("CFulcrumManager.AnalyzeFulcrum: not implemented.")
    End Function

    Private Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean Implements IFulcrumManager.Armed
        Throw New System.NotImplementedException("CFulcrumManager.Armed: not implemented.")
    End Function

    Private Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean Implements IFulcrumManager.CalculateFulcrumLevels
        Throw New System.NotImplementedException("CFulcrumManager.CalculateFulcrumLevels: not implemented.")
    End Function

    Private Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum) Implements IFulcrumManager.EstablishFulcrumLevels
        Throw New System.NotImplementedException("CFulcrumManager.EstablishFulcrumLevels: not implemented.")
    End Sub

    Private Sub ShowFulcrumList() Implements IFulcrumManager.ShowFulcrumList
        Throw New System.NotImplementedException("CFulcrumManager.ShowFulcrumList: not implemented.")
    End Sub

    Private Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean Implements IFulcrumManager.UpdateGraph
        Throw New System.NotImplementedException("CFulcrumManager.UpdateGraph: not implemented.")
    End Function

End Class
