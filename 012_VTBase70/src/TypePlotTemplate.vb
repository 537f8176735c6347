Imports System.Runtime.InteropServices

<Guid("B188DD99-B8F5-43D5-BEDE-E078841847EE")> _
Public Structure TypePlotTemplate ' for plotting charts
    Public nType As enuPlotType 'plyline, chartPattern, etc
    <MarshalAs(UnmanagedType.BStr)> _
    Public sProgID As String
    ''' <summary>
    ''' Copying the template shares this object rather than cloning it.
    ''' </summary>
    Public oPlottable As INSPlottable
    Public nPlotarea As enuPCDChartZone 'on the primary or secondary chart
End Structure
