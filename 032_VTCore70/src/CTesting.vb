Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's test support: data sets made by the program, with no files, for the Test menu.
''' </summary>
<ComClass(CTestingClassId, CTestingInterfaceId)> _
Public Class CTesting
    Implements IOTTesting

    Friend Const TEST_COUNTRY As String = "US"
    Friend Const TEST_EXCHANGE As String = "NYSE"
    Friend Const STANDARD_GROUP As String = "All Symbols"
    Private Const FIRST_PRICE As Single = 100
    ''' <summary>
    ''' Bars of one leg of the zig-zag data set.
    ''' </summary>
    Private Const ZZ_LEG_BARS As Integer = 10

    Private moDP As IOTDP
    Private mbTesting As Boolean

    ''' <summary>
    ''' Fills oDP with nNumRec bars of the test exchange ending at its last trade date: data set
    ''' nDataSet seeds a random walk (the same walk for the same number), or, with bZZ, prices
    ''' that rise and fall by turns in legs of ZZ_LEG_BARS bars.
    ''' </summary>
    Public Sub CreateDataSet(ByVal nDataSet As Integer, ByVal oDP As IOTDP, ByVal nNumRec As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bZZ As Boolean) Implements IOTTesting.CreateDataSet
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oMgr As VTExchangeMgr70.CTradePeriodMgr = CType(goTradePeriodMgr, VTExchangeMgr70.CTradePeriodMgr)
            Dim oTP As INSTradePeriodPC = oMgr.GetReference(String.Empty, TEST_COUNTRY, TEST_EXCHANGE, nPeriodicity, nCompression, enuNSTimeZone.enuTZEastern, Nothing)
            Dim oRandom As New Random(nDataSet)
            Dim dDate As Date = oTP.DateBarsAfter(oTP.MakeTradeDate(Now), 1 - nNumRec)
            Dim fClose As Single = FIRST_PRICE
            Dim fOpen, fHigh, fLow As Single

            For j As Integer = 0 To nNumRec - 1
                ' Opens a little off the close before, so that some bars gap.
                fOpen = fClose + CSng(oRandom.NextDouble - 0.5) / 2
                If bZZ Then
                    fClose = fOpen + If((j \ ZZ_LEG_BARS) Mod 2 = 0, 1, -1)
                Else
                    fClose = Math.Max(1, fOpen + CSng(oRandom.NextDouble - 0.5) * 2)
                End If
                fHigh = Math.Max(fOpen, fClose) + CSng(oRandom.NextDouble) / 2
                fLow = Math.Min(fOpen, fClose) - CSng(oRandom.NextDouble) / 2
                oDP.AddBar(dDate, oTP.ConvertDateToTBO(dDate), fOpen, fHigh, fLow, fClose, 1000 + oRandom.Next(1000), 0, False)
                dDate = oTP.NextTradeDate(dDate)
            Next j
            oMgr.FreeReference(oTP, Nothing)
            moDP = oDP
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The data set made last.
    ''' </summary>
    Public ReadOnly Property GetDP() As IOTDP Implements IOTTesting.GetDP
        Get
            Return moDP
        End Get
    End Property

    Public Function CheckMinBars(ByVal nNumBars As Integer, ByRef sError As String) As Boolean Implements IOTTesting.CheckMinBars
        If moDP Is Nothing OrElse moDP.NumRec < nNumBars Then
            sError = TL("At least %1 bars are needed", nNumBars)
            Return False
        End If
        Return True
    End Function

    Public Property Testing() As Boolean Implements IOTTesting.Testing
        Get
            Return mbTesting
        End Get
        Set(ByVal Value As Boolean)
            mbTesting = Value
        End Set
    End Property

    ''' <summary>
    ''' Makes the profile sProfileName, a real-time one, of the symbols of the data store (of its
    ''' list sImportList), all in the group STANDARD_GROUP, each loading nNumBarsToLoad daily bars.
    ''' The store holds stocks only, so bFutures changes nothing.
    ''' </summary>
    Public Sub CreateStandardProfile(ByVal sProfileName As String, ByVal bFutures As Boolean, ByVal sImportList As String, ByVal nNumBarsToLoad As Integer) Implements IOTTesting.CreateStandardProfile
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lNumSymbols As Integer
            Dim nNumFields As Short
            Dim asCaption() As String = Nothing
            Dim anType() As enuFieldType = Nothing
            Dim avInfo(,) As Object = Nothing

            goGlobals.goLoadSave.GetSymbols(sImportList, lNumSymbols, nNumFields, asCaption, anType, avInfo)
            Dim oProfile As CProfile = CProfile.Create(CProfile.PathOf(sProfileName), enuProfileMode.enuRT, enuPeriodicity.enuPeriodDaily, 1, nNumBarsToLoad)
            For l As Integer = 0 To lNumSymbols - 1
                ' The store's fields: symbol, country, exchange.
                oProfile.AddSymbol(CStr(avInfo(l, 0)), CStr(avInfo(l, 1)), CStr(avInfo(l, 2)), enuSymbolType.enuSymbolTypeStock, CStr(avInfo(l, 0)), STANDARD_GROUP)
            Next l
            oProfile.Close()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#Region " Not joined yet "

    Private Sub NotJoined(ByVal sMember As String)
        modOTError.Log("CTesting.{0}: not joined yet", sMember)
    End Sub

    Public Function RunTests(ByRef sResults As String, ByRef nFailedTests As Integer) As Boolean Implements IOTTesting.RunTests
        NotJoined("RunTests")
        Return Nothing
    End Function

    Public Sub DumpData(ByVal oDP As IOTDP, ByVal sSymbol As String) Implements IOTTesting.DumpData
        NotJoined("DumpData")
    End Sub

    Public Sub GetFocusListData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef aoDP() As IOTDP, ByRef nNumSymbols As Integer) Implements IOTTesting.GetFocusListData
        NotJoined("GetFocusListData")
    End Sub

    Public Function CreatePlot(ByVal sPlotName As String, ByVal oDP As IOTDP, ByVal oGraphMgr As IOTGraphManager) As IOTSystemPlotEx Implements IOTTesting.CreatePlot
        NotJoined("CreatePlot")
        Return Nothing
    End Function

    Public ReadOnly Property GetGraphManager() As IOTGraphManager Implements IOTTesting.GetGraphManager
        Get
            NotJoined("GetGraphManager")
            Return Nothing
        End Get
    End Property

    Public Function FLRandomSymbol(ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nType As enuSymbolType) As Boolean Implements IOTTesting.FLRandomSymbol
        NotJoined("FLRandomSymbol")
        Return Nothing
    End Function

#End Region

End Class
