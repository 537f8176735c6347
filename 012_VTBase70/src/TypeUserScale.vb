Imports System.Runtime.InteropServices

<Guid("28FD7985-C9EC-4BBA-998E-454507B0776B")> _
Public Structure TypeUserScale
    Public tDevScale As tScale           'The development scale
    Public tUserScale As tScale          'The user scale picks from the development scale the variables that the user wishes
    Public bUsed As Boolean              'Is this scale in use?
    Public bLogScale As Boolean          'Whether to show a standard scale or a log scale
    Public nChartZone As enuPCDChartZone 'please do not confuse this with TypePlotTemplate.nPlotarea, as these two variables serve 2 different purposes
    ''' <summary>
    ''' The one-scale-per-zone rule is not enforced here. It holds only if code that sets
    ''' bUseThisScale clears it on the other scales of the same nChartZone.
    ''' </summary>
    Public bUseThisScale As Boolean      'different user scales can be defined, but only one can be used for a given zone.
End Structure
