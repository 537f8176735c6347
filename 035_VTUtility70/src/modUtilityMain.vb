Option Strict Off
Option Explicit On

''' <summary>
''' The program-wide objects and switches. CGlobals reads and writes most of them through its
''' properties; the parts reach them as modUtilityMain.goXxx.
''' </summary>
Public Module modUtilityMain

    Public goGlobals As CGlobals
    Public goMouse As New CBusy
    Public goWorld As VTBase70.IWorld
    ''' <summary>
    ''' The open profile: IsEODProfile, MarketDate, FixedMarketDate, ProfileMode.
    ''' </summary>
    Public goProfile As Object
    ''' <summary>
    ''' The trade-period manager; its default Item(periodicity, compression) is the trade period.
    ''' </summary>
    Public goTradePeriodMgr As Object
    Public goOmniDataDownload As VTBase70.IOmniDataDownload
    Public goOmniDataBatchDownload As VTBase70.IOmniDataBatchDownload
    Public goOptionsDataManager As VTBase70.IOptionsDataManager
    Public goBrokerManager As VTBase70.IBrokerManager
    Public goAlertManager As VTBase70.IAlertManager
    Public goMainWindow As VTBase70.IWindowInfo
    Public goEasySetupManager As VTBase70.IEasySetupManager

    ''' <summary>
    ''' Set while the program runs its own tests, so that nothing waits on the user.
    ''' </summary>
    Public gbAutoTesting As Boolean
    ''' <summary>
    ''' Seconds an internet request may take.
    ''' </summary>
    Public gnInternetTimeOut As Integer
    ''' <summary>
    ''' BSCHART_INIT_TRUE once the profile has initialized its charts.
    ''' </summary>
    Public gnProfileInit As Integer
    Public Const BSCHART_INIT_TRUE As Integer = 1

End Module
