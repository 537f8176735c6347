Option Strict Off
Option Explicit On

''' <summary>
''' The core's globals that the chart uses.
''' </summary>
Public Module modMain

    ''' <summary>
    ''' The chart templates of the settings database, made at start (CCoreLib.PreInit).
    ''' </summary>
    Public goChartTemplateMgr As CChartTemplateMgr

    ''' <summary>
    ''' Shows the debug lines (TBO, record) of the charts' data-values window.
    ''' </summary>
    Public gbDebug As Boolean

End Module
