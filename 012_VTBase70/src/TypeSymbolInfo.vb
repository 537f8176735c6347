' Describes one symbol for COM callers: classification strings marshalled as BSTRs, a start and
' end date, and Single open, high, low, close, volume and previous close values.
Imports System.Runtime.InteropServices

<Guid("6E005544-1BA0-4381-B5BA-8DA746D9B69A")> _
Public Structure TypeSymbolInfo
    <MarshalAs(UnmanagedType.BStr)> _
    Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> _
    Public sExchange As String
    ''' <summary>
    ''' nSymbolType is an enuSymbolType value, unlike the string fields around it.
    ''' </summary>
    Public nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> _
    Public sName As String
    <MarshalAs(UnmanagedType.BStr)> _
    Public sIndex As String
    <MarshalAs(UnmanagedType.BStr)> _
    Public sSector As String
    <MarshalAs(UnmanagedType.BStr)> _
    Public sGroup As String
    <MarshalAs(UnmanagedType.BStr)> _
    Public sSubGroup As String
    Public dStartDate As Date
    Public dEndDate As Date
    Public fOpen As Single
    Public fhigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVOlume As Single
    Public fPrevClose As Single
End Structure
