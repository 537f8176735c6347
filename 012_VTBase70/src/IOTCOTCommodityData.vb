' Exposes a commodity's Commodity, Exchange and Description as read-only strings.
Option Explicit On
 
<System.Runtime.InteropServices.Guid("0E5025B7-24FB-4E7F-B5E5-7D1E60AB85C9")> Public Interface IOTCOTCommodityData

    ReadOnly Property Commodity() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Description() As String

End Interface
