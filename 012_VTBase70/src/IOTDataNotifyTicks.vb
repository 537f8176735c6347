' A callback that receives a Single tick array and a Date time array together with the IOTRTData
' that sent them.
Option Explicit On
 
<System.Runtime.InteropServices.Guid("579A4AA3-D32B-4D0F-877C-170A0C95AD8A")> Public Interface IOTDataNotifyTicks

    Sub NotifyTrades(ByVal oRTData As IOTRTData, ByRef afTicks() As Single, ByRef adTimes() As Date)
    ReadOnly Property Name() As String

End Interface
