' Declares a COM-visible test harness contract. It runs a test suite and reports a text summary
' and a failure count, builds synthetic data sets and standard profiles, creates plots against a
' graph manager, and fetches data for a set of symbols. RunTests returns its details through two
' ByRef outputs as well as its Boolean, so callers read sResults and nFailedTests after the call.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<GuidAttribute("6D8DA803-E7DF-435C-9428-8EEB0828932E")> _
Public Interface IOTTesting

    Function RunTests(ByRef sResults As String, ByRef nFailedTests As Integer) As Boolean
    Sub CreateDataSet(ByVal nDataSet As Integer, _
                      ByVal oDP As IOTDP, _
                      ByVal nNumRec As Integer, _
                      ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short, _
                      ByVal bZZ As Boolean)

    Sub DumpData(ByVal oDP As IOTDP, ByVal sSymbol As String)

    Sub GetFocusListData(ByVal nPeriodicity As enuPeriodicity, _
                         ByVal nCompression As Short, _
                         ByRef aoDP() As IOTDP, _
                         ByRef nNumSymbols As Integer)

    Sub CreateStandardProfile(ByVal sProfileName As String, _
                                ByVal bFutures As Boolean, _
                                ByVal sImportList As String, _
                                ByVal nNumBarsToLoad As Integer)

    ''' <summary>
    ''' The reason for a failed check comes back through sError. The Boolean alone does not say why.
    ''' </summary>
    Function CheckMinBars(ByVal nNumBars As Integer, _
                          ByRef sError As String) As Boolean

    Function CreatePlot(ByVal sPlotName As String, _
                        ByVal oDP As IOTDP, _
                        ByVal oGraphMgr As IOTGraphManager) As IOTSystemPlotEx
    ReadOnly Property GetDP() As IOTDP
    ReadOnly Property GetGraphManager() As IOTGraphManager

    ' True if the system in testing mode, false if real time or other runs
    Property Testing() As Boolean

    Function FLRandomSymbol(ByRef sSymbol As String, _
                            ByRef sCountry As String, _
                            ByRef sExchange As String, _
                            ByRef nType As enuSymbolType) As Boolean
End Interface
