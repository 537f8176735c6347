Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTUtility70
Imports VTVotingEngine70

''' <summary>
''' The data packages' manager: a DP asks it for its symbol's information, its trade periods and
''' the DPs of other symbols, which it gets through the data server.
''' </summary>
Public Class CDPMgr
    Implements IOTDPMgr

    ''' <summary>
    ''' Serves data packages to other code. It fills a symbol key, gets the symbol's data from the
    ''' global data server, and loads the requested periodicity and compression when they are not
    ''' loaded yet. It then hands back the DP. Every reference it takes is listed here, so
    ''' FreeDataReference releases only references this manager took, each once. Trade periods come
    ''' from the global trade-period manager, symbol objects from CSymbol, and the list-membership
    ''' test goes to the data server.
    ''' </summary>
    Private ReadOnly mcolReferences As New Generic.List(Of IOTRTData)

    Public Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP Implements IOTDPMgr.GetDPEx
        ' Passes bKeepReference False, so the reference taken for the lookup is freed before the
        ' DP is returned.
        Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, nPeriodicity, nCompression, bUselDP, False)
    End Function

    ''' <summary>
    ''' The DP of another symbol, loaded from the data store; with bKeepReference the data stays
    ''' held until FreeDataReference.
    ''' </summary>
    Public Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP Implements IOTDPMgr.GetDPExEx
        Dim oRTData As IOTRTData = Nothing
        GetDPExEx = GetDataReference(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, nPeriodicity, nCompression, bUselDP, oRTData)
        ' A failed lookup leaves oRTData Nothing, so there is nothing to free.
        If Not bKeepReference AndAlso oRTData IsNot Nothing Then FreeDataReference(oRTData)
    End Function

    Public Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP Implements IOTDPMgr.GetDataReference
        ' The caller's key is filled in even when the data server returns nothing.
        tDPSymbol.sSymbol = sSymbol
        tDPSymbol.sCountry = sCountry
        tDPSymbol.sExchange = sExchange
        tDPSymbol.nSymbolType = nSymbolType
        oRTData = goDataServer.GetReference(sSymbol, sCountry, sExchange, nSymbolType, Nothing)
        ' Nothing from the data server is passed on as a Nothing DP, and nothing is listed.
        If oRTData Is Nothing Then Return Nothing
        ' Each call adds one entry. The same data taken twice is listed twice and needs two
        ' FreeDataReference calls.
        mcolReferences.Add(oRTData)
        ' Loading runs only when this periodicity and compression haven't had their first load.
        ' Otherwise the DP already held is returned as it is.
        If Not oRTData.InitialDataLoadedPC(nPeriodicity, nCompression) Then
            oRTData.AddPCToLoad(nPeriodicity, nCompression, 0)
            oRTData.LoadData(String.Empty, 0)
        End If
        Return oRTData.DP(nPeriodicity, nCompression)
    End Function

    Public Sub FreeDataReference(ByVal oRTData As IOTRTData) Implements IOTDPMgr.FreeDataReference
        ' Remove returns False for a reference not in the list. A second free, or a reference
        ' taken elsewhere, therefore never lowers the data server's count.
        If mcolReferences.Remove(oRTData) Then goDataServer.FreeReference(oRTData, Nothing)
    End Sub

    Public Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements IOTDPMgr.GetTradePeriod
        Return goTradePeriodMgr.GetReference(sSymbol, sCountry, sExchange, nPeriodicity, nCompression, enuNSTimeZone.enuTZInvalid, Nothing)
    End Function

    ''' <summary>
    ''' A symbol confirms itself: no confirming symbols are kept.
    ''' </summary>
    Public Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType) Implements IOTDPMgr.GetConfirmingSymbolOT
        sSymbol = sDPSymbol
        sCountry = sDPCountry
        sExchange = sDPExchange
        nSymbolType = nDPSymbolType
    End Sub

    Public Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol Implements IOTDPMgr.GetSymbolObject
        Dim oSymbol As New CSymbol
        oSymbol.Initialize(oDP.Symbol, oDP.Country, oDP.Exchange, oDP.SymbolType)
        Return oSymbol
    End Function

    Public Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTDPMgr.CreateDP
        Dim oDP As New CDP
        ' The tick size comes from a CSymbol lookup of the same key and the trade period from
        ' GetTradePeriod. This manager is passed to the new DP.
        oDP.Initialize(sSymbol, sCountry, sExchange, nSymbolType, New CSymbol().GetSymbol(sSymbol, sCountry, sExchange, nSymbolType).TickSize, nPeriodicity, nCompression, GetTradePeriod(sSymbol, sCountry, sExchange, nPeriodicity, nCompression), Me, Nothing, Nothing)
        Return oDP
    End Function

    ''' <summary>
    ''' Fills the missing parts of a symbol's key from the reference symbol's.
    ''' </summary>
    Public Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean Implements IOTDPMgr.ResolveSymbol
        ' Example: (IBM, empty, empty, invalid) resolved against (MSFT, US, NYSE, stock) gives
        ' (IBM, US, NYSE, stock). An empty symbol returns False with the copy made but not filled.
        tSymbolResolved = tSymbolToResolve
        If String.IsNullOrEmpty(tSymbolResolved.sSymbol) Then Return False
        If String.IsNullOrEmpty(tSymbolResolved.sCountry) Then tSymbolResolved.sCountry = tRefSymbol.sCountry
        If String.IsNullOrEmpty(tSymbolResolved.sExchange) Then tSymbolResolved.sExchange = tRefSymbol.sExchange
        ' Any type at or below enuSymbolTypeInvalid counts as missing and takes the reference
        ' symbol's type.
        If tSymbolResolved.nSymbolType <= enuSymbolType.enuSymbolTypeInvalid Then tSymbolResolved.nSymbolType = tRefSymbol.nSymbolType
        Return True
    End Function

    ''' <summary>
    ''' Whether a symbol is in a list: the focus list holds the symbols the data server holds.
    ''' </summary>
    Public Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTDPMgr.InList
        ' The answer depends only on the symbol key. The data server holds a key while at least
        ' one reference to it is open.
        Return goDataServer.Exists(sSymbol, sCountry, sExchange, nSymbolType)
    End Function

End Class
