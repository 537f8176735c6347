Imports System.Runtime.InteropServices

<Guid("B74B8054-C039-4C74-9F5E-23031D9F9073")> _
Public Structure TypeAnalyzeSettings
    Public bFixedMarketDate As Boolean   'if true use the fixed date in dMarketDate otherwise use the endDate of the backtest
    ''' <summary>
    ''' Date fields left unset hold Date.MinValue.
    ''' </summary>
    Public dMarketDate As Date          'fixed date date for best set of parameters.
    Public dStatsDate As Date           'A specific backtest run date to generate the statistics.
    Public bStatsAtLastBar As Boolean   'if true display statistics at last bar
    Public dLastOptimized As Date        'Must keep this date on TypeAnalyzeSettings for Group Trader to work correctly
    Public dBTEndDate As Date            'End date of the backtest run
    Public dBTRunDate As Date            'Run date of the backtest run (not the build - date).
    ''' <summary>
    ''' Keep the MarshalAs attributes and the field order as they are; together they fix the
    ''' unmanaged layout of this structure.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)> _
    Public bFloatingBacktest As Boolean  'If true, backtest relative to last bar, else use the dates in dBTFixedStartDate and dBTFixedEndDate
    Public dBTFixedStartDate As Date     'Backtest fixed start date
    Public dBTFixedEndDate As Date       'Backtest fixed end date
    Public nLenBT As Integer             'Length in days of backtest
    Public nLenFT As Integer             'Length in days of forwardtest
    Public bFloatingForwadTest As Boolean   'If true, forward test start date = backtest end date + 1 day
    Public dFTFixedStartDate As Date        'Forwardtest start date.
    Public dFTFixedEndDate As Date          'Forwardtest fixed end date.
    Public dFTStartDate As Date			'Forwardtest next start date
    Public dFTEndDate As Date			'Forwardtest next end date
    ''' <summary>
    ''' Periodicity and compression are set as a pair, like the pairs on IWorld.
    ''' </summary>
    Public nUpdatePeriodicity As enuPeriodicity
    Public nUpdateCompression As Short
    Public nPass As enuNeuralNetworkPass    'NNet pass-  (ff, training, setaside)
    Public tCommissions As TypeTradeCommissions 'Trading commissions.
    <MarshalAs(UnmanagedType.Bool)> _
    Public bOptimized As Boolean            'Has the automatic optimization been run or not
    <MarshalAs(UnmanagedType.Bool)> _
    Public bFullRun As Boolean              'Run the backtest with newly optimzed parameters.
    Public dSymBTStartDate As Date          'Symbol specific backtest start date
    Public dSymBTEndDate As Date            'Symbol specific backtest end date
    <MarshalAs(UnmanagedType.Bool)> _
    Public bOptimizeAsNeeded As Boolean     'if true optimze the symbol only if the group is optimized. otherwise optimze the symbol any time a backtest is executed automatically 
    ''' <summary>
    ''' A new structure has this at 0, which is enuAnalyzedStrategies.enuNone, and asStrategies set
    ''' to Nothing.
    ''' </summary>
    Public nAnalyzedStrategies As enuAnalyzedStrategies 'Determines which Trading System Ba files are preserved after a backtest is performed.
    Public asStrategies() As String         'Contains the names of the trading systems analyzed (used with enuSpecified)
    <MarshalAs(UnmanagedType.Bool)> _
    Public bDynamicBacktest As Boolean      'Indicates whether dynamic backtest should be performed or not
    Public nDynamicConfirmId As Integer     'Contains the id or reference number of the dynamic confirm symbol a chart will respond to
    <MarshalAs(UnmanagedType.Bool)> _
    Public bForceFullOptimization As Boolean 'OT7.383 feature
End Structure
