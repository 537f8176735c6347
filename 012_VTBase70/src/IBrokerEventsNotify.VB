Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<Guid("D9E2AE22-CAB7-40E2-A703-AB93571DCAB4")> _
Public Interface IBrokerEventsNotify
    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub OnConnect(ByVal sBroker As String)
    Sub OnDisconnect(ByVal sBroker As String)
    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
    Sub QuotesOnConnect(ByVal sBroker As String)
    Sub QuotesOnDisconnect(ByVal sBroker As String)
    'Adding call to obtain name of client calling these notifications for debugging purposes
    ReadOnly Property Name() As String
End Interface
