' Callbacks that a data source invokes for ticks, bar updates and other changes, each carrying the
' IOTRTData that raised it. Name and IsChart describe the listener.
Option Explicit On
 
<System.Runtime.InteropServices.Guid("0E158267-B154-4BE2-9886-DB0175A51913")> Public Interface IOTDataNotify

    Sub NotifyTick(ByVal oRTData As IOTRTData, ByVal bTrade As Boolean, ByVal bLastTick As Boolean)
    Sub NotifyBars(ByVal oRTData As IOTRTData, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumBars As Integer)
    Sub NotifyChange(ByVal oRTData As IOTRTData, ByVal nMessage As enuDataChangedType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ReadOnly Property Name() As String
    ReadOnly Property IsChart() As Boolean
End Interface
