Option Strict On

''' <summary>
''' Process-wide shared objects and settings. Fields declared without New start as Nothing until
''' something assigns them.
''' </summary>
Public Module modMain
    Friend Const PROJECT_NAME As String = "Process Library"
    Friend Const PROJECT_NAME_SHORT As String = "Process"
    Friend Const PROJECT_NAMESPACE As String = "VTProcess70"
    '--Analyze workspace objects
    Public goAnalyzeServer As CAnalyzeServer

    Public Const NATIVEDATASOURCE As String = "Dalriza"
    Public goOmniScans As VTBase70.IOmniScans

    Public goDataSymbolObject As CSymbol

    '--Data workspace objects: the data server (quotes, bars and symbol handles of the real-time
    '  feed), the core's command queue and progress status, and the trace switch of the process
    Public goDataServer As CDataServer
    Public goOTProcessCallback As VTBase70.IOTProcessCallback
    Public goProcess As VTBase70.IOTProcessStatus
    Public goTraceSwitch As New System.Diagnostics.TraceSwitch("TraceProcess", "Process Tracing")

    Friend goCOTData As CCOTData
    Friend goSeasonality As CSeasonality
    Public goGraphicalObjects As CGraphicalObjects
    Public goSecurity As VTBase70.CSecurity
    Public goUserInterface As VTBase70.IVTUserInterface

    Public Const COMPRESSION_LOADDATA As Short = 1 'provide DP


    Friend gbTraceData As Boolean = False
    ''' <summary>
    ''' The level comes from a DebugRealTime entry in the application config. Without that entry the
    ''' switch stays Off.
    ''' </summary>
    Friend gtsDebugRealTime As New System.Diagnostics.TraceSwitch("DebugRealTime", "RealTime Tracing")

    Public Const ALLSTRATEGIES As String = "All Strategies"

    ''' <summary>
    ''' Built on first access to any member of this module, since module field initializers run at
    ''' that point.
    ''' </summary>
    Public goSymbolMgr As New CSymbolMgr

    Public Const PAT_STATS_TABLE As String = "PatternStats"
    Public Const INI_SECT_TASK_LIST As String = "To Do List"
    Public Const INI_ITEM_DATE_LAST_TESTSYSTEMS As String = "LastTestSystems Date"

    ''' <summary>
    ''' Writes a trace line of the process (the message formatted with its arguments) when the
    ''' process trace switch is at Info or above.
    ''' </summary>
    Friend Sub TraceInfo(ByVal sFormat As String, ByVal ParamArray avArgs() As Object)
        If goTraceSwitch.TraceInfo Then Trace.WriteLine(String.Format(sFormat, avArgs), PROJECT_NAME_SHORT)
    End Sub

    ''' <summary>
    ''' VB date literals are always month/day/year, so this is 1 January 1970 whatever the locale.
    ''' </summary>
    Public Const RootDate As Date = #1/1/1970#
    Public Const DEF_DATE As Date = #1/1/1998#


    ''' <summary>
    ''' Both paths start with a backslash. Appending one to a folder that already ends in a
    ''' separator gives a doubled separator.
    ''' </summary>
    Friend Const COTDATABASE As String = "\Database\cot32.otd"
    Friend Const SEASONALITYDATABASE As String = "\Database\season32.otd"

    ''' <summary>
    ''' The loaded strategies and the timeframes they vote on; empty until strategies are added.
    ''' </summary>
    Public goVote As New CStrategyManager
    ''' <summary>
    ''' Set by the program's start: the profile's settings file, the 3-D map's transform and the
    ''' form on the user-interface thread that notifications are handed to. They are Nothing until
    ''' then.
    ''' </summary>
    Public goProfileIni As VTUtility70.CIni
    Public goTransform As CTransform
    Public gfrmThreadSynch As System.Windows.Forms.Form
    ''' <summary>
    ''' The indicator library the analysis hands to the pattern engine.
    ''' </summary>
    Public goIndiLib As VTBase70.CIndicatorLibBase = New VTIndi70.CIndicatorLib

End Module
