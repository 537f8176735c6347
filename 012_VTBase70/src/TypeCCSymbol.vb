Imports System.Runtime.InteropServices

''' <summary>
''' Pairs an IOTDP reference with a date under a fixed COM Guid.
''' </summary>
<Guid("2F7EBFDF-757F-4899-93DA-1FB60258C84F")> _
Public Structure TypeCCSymbol
    Public dp As IOTDP
    Public fnDate As Date
End Structure
