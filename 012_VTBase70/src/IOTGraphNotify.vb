' Declares, with a fixed COM identity, the callback through which graph objects are reported as
' added, deleted or changed, along with a byte-array payload and an integer tag.
Imports System.Runtime.InteropServices

<Guid("39EDAE80-1396-45A0-80CE-44CB00817D86")> Public Interface IOTGraphNotify
    Sub NotifyGraphAdded(ByVal oGraph As IOTGraph)
    Sub NotifyGraphDeleted(ByVal oGraph As IOTGraph)
    Sub NotifyGraphChanged(ByVal oGraph As IOTGraph)
    Function GraphData() As Byte()
    Property Tag() As Integer
End Interface
