Imports System.Runtime.InteropServices

''' <summary>
''' Carries group-trading options as one flat, COM-visible structure: sort and calculation field
''' names, chart counts, a voting method with its percentage, and on/off switches.
''' </summary>
<Guid("1B6C3104-7647-48AF-A345-9417249EDBE3")> _
Public Structure TypeGroupTraderSettings
    ''' <summary>
    ''' Strings cross as BSTRs and each flag below as a 4-byte Win32 BOOL, so field order and these
    ''' attributes fix the unmanaged layout.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> _
    Public sSortField As String
    <MarshalAs(UnmanagedType.BStr)> _
    Public sCalcField As String
    Public nChartsPlotted As Integer
    Public nTopCharts As Integer
    Public nLoopBack As Integer
    Public nVotingMethod As enuGroupVotingMethod
    Public fPercentage As Single
    <MarshalAs(UnmanagedType.Bool)> _
    Public bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> _
    Public bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> _
    Public bUseNewAndReinforced As Boolean
    <MarshalAs(UnmanagedType.Bool)> _
    Public bPlotGroupChart As Boolean
    <MarshalAs(UnmanagedType.Bool)> _
    Public bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> _
    Public bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> _
    Public bRunStrategiesOnGroupSymbols As Boolean 'OT7.394

End Structure
