' Declares a COM-visible interface exposing a single read-only Commodity string.
Imports System.Runtime.InteropServices

<Guid("43402D77-D472-43F2-A341-F45E77B29820")> Public Interface IOTSeasonalityData
    ReadOnly Property Commodity() As String
End Interface
