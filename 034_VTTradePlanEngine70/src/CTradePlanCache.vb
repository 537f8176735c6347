Imports VTBase70

''' <summary>
''' The trade plans the manager runs, one a symbol: keyed by symbol, country, exchange and
''' symbol type, as every lookup of the manager addresses them.
''' </summary>
Friend Class CTradePlanCache

    Private ReadOnly mcolPlans As New Dictionary(Of String, ITradePlan)

    ''' <summary>
    ''' Example: "IBM", "US", "NYSE" and enuSymbolTypeStock give "IBM;US;NYSE;1".
    ''' </summary>
    Private Shared Function PlanKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & CInt(nSymbolType)
    End Function

    ''' <summary>
    ''' A plan already cached for the symbol is replaced.
    ''' </summary>
    Friend Sub Add(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTradePlan As ITradePlan)
        SyncLock mcolPlans
            mcolPlans(PlanKey(sSymbol, sCountry, sExchange, nSymbolType)) = oTradePlan
        End SyncLock
    End Sub

    Friend Function Contains(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        SyncLock mcolPlans
            Return mcolPlans.ContainsKey(PlanKey(sSymbol, sCountry, sExchange, nSymbolType))
        End SyncLock
    End Function

    ''' <summary>
    ''' Nothing when no plan is cached for the symbol.
    ''' </summary>
    Friend Function GetPlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
        Dim oTradePlan As ITradePlan = Nothing

        SyncLock mcolPlans
            mcolPlans.TryGetValue(PlanKey(sSymbol, sCountry, sExchange, nSymbolType), oTradePlan)
        End SyncLock
        Return oTradePlan
    End Function

    Friend Sub Remove(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        SyncLock mcolPlans
            mcolPlans.Remove(PlanKey(sSymbol, sCountry, sExchange, nSymbolType))
        End SyncLock
    End Sub

    ''' <summary>
    ''' A copy of the cached plans, so callers may add or remove plans while they walk it.
    ''' </summary>
    Friend ReadOnly Property CachedPlans() As List(Of ITradePlan)
        Get
            SyncLock mcolPlans
                Return New List(Of ITradePlan)(mcolPlans.Values)
            End SyncLock
        End Get
    End Property

    Friend Function PlansByTemplateTarget(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As List(Of ITradePlan)
        Return CachedPlans.FindAll(Function(oTradePlan As ITradePlan) oTradePlan.TemplateTarget = nTarget)
    End Function

End Class
