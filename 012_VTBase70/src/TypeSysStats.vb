Imports System.Runtime.InteropServices

<Guid("A7E6B2D4-A892-4BA4-A590-61030E5FFFEB")> _
Public Structure TypeSysStats
    Public resParm() As Single  'Array of paramters by short name
    ''' <summary>
    ''' Trade counts are Short, so each is capped at 32,767. nHitRate is a whole percent, while
    ''' nSigRate is a Single.
    ''' </summary>
    Public nl As Short          'Number of longs
    Public pl As Short          'Number of profitable longs
    Public lpp As Single 'Long profit's
    Public ns As Short          'Number of shorts
    Public ps As Short          'Number of profitable shorts
    Public spp As Single 'Short profit's
    Public fNet As Single
    Public fAPR As Single
    Public nDaysInMarket As Short ' in % or out % 
    Public fAvgPerTrade As Single  ' $/ trade 
    Public nHitRate As Short    ' in %
    Public nSigRate As Single  ' in %
    '## CR-12472 : Add the Date Range for group level "Report Manager"
    Public dBTEndDate As Date            'End date of the backtest run
End Structure
