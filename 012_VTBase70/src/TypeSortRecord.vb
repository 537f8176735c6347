' One sortable entry: symbol, country, exchange and type identify it, nRecord holds a record
' number, and Single, Integer and String data fields carry its values.
Imports System.Runtime.InteropServices

<Guid("75C2471A-2654-4EA1-AEA9-9C40A2BE6663")> _
Public Structure TypeSortRecord
    <MarshalAs(UnmanagedType.BStr)> _
    Public sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> _
    Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> _
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public nRecord As Integer
    Public fDataSingle As Single
    Public nDataInteger As Integer
    <MarshalAs(UnmanagedType.BStr)> _
    Public sDataString As String
End Structure
