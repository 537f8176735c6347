Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

'*******************************************************************************
' The utility object is a convenient way for adding errors and messages to the programs error
' log.
'*******************************************************************************
<GuidAttribute("CDCDF5BC-7364-4473-B86D-A3AF9374AEDC")> _
Public Interface IOTUtility
    Inherits IBrokerEventsNotify
    Inherits IOrderEventsNotify
    Inherits IPositionEventsNotify
    Inherits IOrderNotificationEventsNotify
    Inherits IAlertNotify
    Inherits IFulcrumNotify
    Inherits System.IDisposable

    ''' <summary>
    ''' Takes a single connection flag.
    ''' </summary>
    Sub RelayBrokerConnection(ByVal bConnection As Boolean)
    ''' <summary>
    ''' Returns a Boolean result.
    ''' </summary>
    Function ResetOpenPositions() As Boolean

    ' Sets current price and last trade date.
    Sub SetFLPositionValue(ByVal oPosition As IPosition)

    ''' <summary>
    ''' oWindow is ByRef, so the call may replace the caller's object.
    ''' </summary>
    Sub MainWindowDetails(ByRef oWindow As IWindowInfo)

    ' Return symbol information.
    Function GetSymbolInfo(ByVal sSymbol As String, _
                       ByVal sCountry As String, _
                       ByRef oSymbol As INSSymbol) As Boolean

    ' Returns the periodicty and compression of the 'price' plotarea of the current chart
    Sub GetCurrentPC(ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short)

    ' Returns an ID based key sorted list of all items of the given type
    ' For systems the key is not the ID of the signals in the system, only
    ' the ID of the system in general
    <GuidAttribute("B84F564B-54F9-4441-A0D8-77E6EE035E7C")> _
    Enum enuSDKCollectionType
        ''' <summary>
        ''' Values start at 1, so 0 matches no member.
        ''' </summary>
        enuIndicators = 1
        ''' <summary>
        ''' Value 2.
        ''' </summary>
        enuStops = 2
        ''' <summary>
        ''' Value 3.
        ''' </summary>
        enuSystems = 3
    End Enum
    ''' <summary>
    ''' Returns a non-generic SortedList, so keys and items come back as Object and need casting
    ''' under Option Strict.
    ''' </summary>
    Function GetSDKCollection(ByVal nType As enuSDKCollectionType) As SortedList

    ''' <summary>
    ''' Uses the same four symbol values as the data calls. RefreshCharts takes none.
    ''' </summary>
    Sub RefreshChart(ByVal sSymbol As String, _
               ByVal sCountry As String, _
               ByVal sExchange As String, _
               ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Takes no arguments, unlike RefreshChart.
    ''' </summary>
    Sub RefreshCharts()

    ' Creates and returns the requested stop abstract stop object
    Function CreateStop(ByVal sProgID As String) As CStopBase

    ' Returns the indicators library
    Function IndicatorLib() As CIndicatorLibBase

    ' Returns a data interface and starts the data flow  If another 
    ' data request is for the same symbol, the same data object is 
    ' returned for the request. Call Free data reference when you are
    ' done with the data object.
    Function GetDataReference(ByVal sSymbol As String, _
                          ByVal sCountry As String, _
                          ByVal sExchange As String, _
                          ByVal nSymbolType As enuSymbolType, _
                          ByVal oDataNotify As IOTDataNotify) As IOTRTData

    ' Call Free data reference when you are done with the data object.
    Sub FreeDataReference(ByVal oData As IOTRTData, ByVal oDataNotify As IOTDataNotify)

    ''' <summary>
    ''' sHandle comes back ByRef. Keep it to pass to UnSubscribeAnalyzeNotification.
    ''' </summary>
    Sub SubscribeAnalyzeNotification(ByVal oNotify As INSAnalyzeNotify, ByRef sHandle As String)
    ''' <summary>
    ''' Takes the handle returned by SubscribeAnalyzeNotification.
    ''' </summary>
    Sub UnSubscribeAnalyzeNotification(ByVal sHandle As String)

    ' Adds a graph object to the current chart, other charts with the same PC 
    ' and symbol are also updated with the new graph.
    Function AddGraph(ByVal sSymbol As String, _
                      ByVal sCountry As String, _
                      ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, _
                      ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short, _
                      ByVal oGraph As IOTGraph) As Boolean

    ' Replaces the 'oGraph' object, currently attached to the graph manager, with 
    ' the supplied 'oGraph' object.
    Function ChangeGraph(ByVal sSymbol As String, _
                      ByVal sCountry As String, _
                      ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, _
                      ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short, _
                      ByVal oGraph As IOTGraph) As Boolean

    ''' <summary>
    ''' Takes the same seven arguments as AddGraph and ChangeGraph.
    ''' </summary>
    Function DeleteGraph(ByVal sSymbol As String, _
                      ByVal sCountry As String, _
                      ByVal sExchange As String, _
                      ByVal nSymbolType As enuSymbolType, _
                      ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short, _
                      ByVal oGraph As IOTGraph) As Boolean

    ''' <summary>
    ''' Unlike the other graph calls, this one selects by graph type and nTag rather than by a graph
    ''' object.
    ''' </summary>
    Function GetGraph(ByVal sSymbol As String, _
                       ByVal sCountry As String, _
                       ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType, _
                       ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, _
                       ByVal nGraphType As enuGraphType, _
                       ByVal nTag As Integer) As IOTGraph

    ''' <summary>
    ''' Takes the same seven arguments as AddGraph.
    ''' </summary>
    Function SelectGraph(ByVal sSymbol As String, _
            ByVal sCountry As String, _
            ByVal sExchange As String, _
            ByVal nSymbolType As enuSymbolType, _
            ByVal nPeriodicity As enuPeriodicity, _
            ByVal nCompression As Short, _
            ByVal oGraph As IOTGraph) As Boolean

    ' Returns the end of day mode date.  This handle the focuses that operate outside of the
    ' current timezone.  Gets trade period for the NS primary record, then converts that 
    ' primary record into the symbols market time.  The UTC is used as a base for the 
    ' conversion. This function uses the 'end' date.  This is more relevent in the current
    ' VT design then the 'start' date.  
    Function GetMarketDate(ByVal oTP As INSTradePeriodPC) As Date

    'this function disables the trend line alerts, in case we need to
    'delete an alert in VT after received a deletion command from a
    'trend line
    '
    Sub EnableTrendlineAlert(ByVal sSymbol As String, _
               ByVal sCountry As String, _
               ByVal sExchange As String, _
               ByVal nSymbolType As enuSymbolType, _
               ByVal nAlertID As Integer, _
               ByVal bEnable As Boolean, _
               ByVal nAlertLine As Short)

    'this function deletes the alert created for the trend line
    Sub RemoveTrendlineAlert(ByVal sSymbol As String, _
               ByVal sCountry As String, _
               ByVal sExchange As String, _
               ByVal nSymbolType As enuSymbolType, _
               ByVal nAlertID As Integer, _
               ByVal bRemoveChart As Boolean)

    'this function deletes the fulcrum created for the trend line
    Sub RemoveFulcrum(ByVal sSymbol As String, _
               ByVal sCountry As String, _
               ByVal sExchange As String, _
               ByVal nSymbolType As enuSymbolType, _
               ByVal nFulcrumID As Integer)
    'this function creates a bit field based on NSIntervals
    'bits have the following format:
    '   bit      interval
    '   0          1
    '   1          2
    '   2          3
    '   3          4
    '   4         5
    '   5          6
    '   6          10
    '   7          15
    '   8          20
    '   9          30
    '   10        60
    '   11        120
    '   12        240
    '   13        360
    '   14      720
    '   15       1440

    Function LoadedPCs(ByRef anPeriodicities() As enuPeriodicity, ByRef anCompressions() As Short) As Long
    'This function is called when a watchlist is loaded and when the user
    'selects a new broker from the preferences pane
    Sub SetBroker(ByVal sBroker As String)

    'this is a new function to determine if we are running in SIMMODE.
    'at some point we will have to adapt the enuMode enum to include SIMMODE
    Function SimMode() As Boolean

    ''' <summary>
    ''' Takes only the symbol, without country, exchange or type.
    ''' </summary>
    Sub RefreshRowFL(ByVal sSymbol As String)

    'This function ensures that the symbol is in the currently selected FL
    'If not, the symbol will be added to the FL
    Function EnsureSymbolInFL(ByVal oSymbol As INSSymbol) As Boolean

    'This function was added to allow a MOne expiry list to
    'swap back monthly charts. It is similar to a triggered swap
    'in action
    Sub ReplaceChart(ByVal sSymbol As String, _
               ByVal sCountry As String, _
               ByVal sExchange As String, _
               ByVal nSymbolType As enuSymbolType, _
               ByVal nPeriodicity As enuPeriodicity, _
               ByVal nCompression As Short)

    ''' <summary>
    ''' Takes a periodicity and compression pair, the same pair that GetCurrentPC returns.
    ''' </summary>
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, _
                               ByVal nCompression As Short)
    'This function was created because we have a new way to retrieve
    'the information from the main window.
    Sub MainChartDetails(ByRef oWindow As IWindowInfo)

    ''' <summary>
    ''' Takes a single enable flag.
    ''' </summary>
    Sub NotificationsAlert(ByVal bEnable As Boolean)

    'This is a new function that will be used to handle the new NSAuthenticator
    'class.
    Sub PerformDalrizaSubCheck()

    ''' <summary>
    ''' Takes no arguments.
    ''' </summary>
    Sub RefreshBrokerList()
    ''' <summary>
    ''' Takes a single connection flag.
    ''' </summary>
    Sub RelayEliteConnection(ByVal bConnection As Boolean)

    'Semi-Obsolete
    Function DoBrokerageAgreementCheck() As Boolean

    ''' <summary>
    ''' Reads a flag kept per broker and account. SetSendTradesToElite writes it.
    ''' </summary>
    Function GetSendTradesToElite(ByVal sBroker As String, _
                                  ByVal sAccountName As String) As Boolean

    ''' <summary>
    ''' Writes the flag that GetSendTradesToElite reads for the same broker and account.
    ''' </summary>
    Sub SetSendTradesToElite(ByVal sBroker As String, _
                             ByVal sAccountName As String, _
                             ByVal bSend As Boolean)

    'to be used by jupiter for signal date, entry date, advisor number,
    'closest stop name and the closest stop level.
    'if there are no orders in the Order Grand, this function returns FALSE.

    Function CurrentOrderDetails(ByVal sSymbol As String, _
                    ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType, _
                    ByVal nPeriodicity As enuPeriodicity, _
                    ByVal nCompression As Short, _
                    ByRef dSignalDate As Date, _
                    ByRef dEntryDate As Date, _
                    ByRef nAdvisor As Integer, _
                    ByRef sClosestStop As String, _
                    ByRef fClosestStopLevel As Single _
                    ) As Boolean

    ''' <summary>
    ''' Uses the same four symbol values as the chart calls.
    ''' </summary>
    Sub SwitchSessionsView(ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Read-only.
    ''' </summary>
    ReadOnly Property Mode() As enuMode

    ReadOnly Property ActiveChartHandle() As Integer   'Index of the active chart

    ' True if broker:demo
    ReadOnly Property ProUser() As Boolean

    ' Number associated with the database
    ReadOnly Property CustNum() As Integer

    ' Name of the loaded profile in <>
    ReadOnly Property ProfileName() As String

End Interface
