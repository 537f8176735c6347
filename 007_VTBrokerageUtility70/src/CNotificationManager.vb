Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' Hands a broker client's broker, account, order and position events on to the windows and
''' objects advised for that broker. Advise gives a handle; Unadvise with it ends the advice.
''' </summary>
Public Class CNotificationManager

    Public Enum enuBrokerEvent
        beConnect
        beDisconnect
        beServerTimeAvailable
    End Enum

    Public Enum enuAccountEvent
        aeAdd
        aeDelete
        aeUpdate
        aeSetDefault
    End Enum

    Public Enum enuOrderEvent
        oeAdd
        oeUpdate
        oeDelete
        oeDeleteFromHist
    End Enum

    Public Enum enuPositionEvent
        peAdd
        peDelete
        peUpdate
        peMove
    End Enum

    ''' <summary>
    ''' One advice: the broker it is for and the object that is told.
    ''' </summary>
    Private Class CAdvice
        Public sBroker As String
        Public oNotify As Object
    End Class

    ' Keyed by handle; one list a kind of event.
    Private ReadOnly mcolBrokerAdvices As New Dictionary(Of String, CAdvice)
    Private ReadOnly mcolAccountAdvices As New Dictionary(Of String, CAdvice)
    Private ReadOnly mcolOrderAdvices As New Dictionary(Of String, CAdvice)
    Private ReadOnly mcolOrderNotificationAdvices As New Dictionary(Of String, CAdvice)
    Private ReadOnly mcolPositionAdvices As New Dictionary(Of String, CAdvice)

    Public Sub AdviseBrokerEvents(ByVal sBroker As String, ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
        sHandle = Advise(mcolBrokerAdvices, sBroker, oNotify)
    End Sub

    Public Sub UnadviseBrokerEvents(ByVal sBroker As String, ByVal sHandle As String)
        Unadvise(mcolBrokerAdvices, sHandle)
    End Sub

    Public Sub AdviseAccountEvents(ByVal sBroker As String, ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String)
        sHandle = Advise(mcolAccountAdvices, sBroker, oNotify)
    End Sub

    Public Sub UnadviseAccountEvents(ByVal sBroker As String, ByVal sHandle As String)
        Unadvise(mcolAccountAdvices, sHandle)
    End Sub

    Public Sub AdviseOrderEvents(ByVal sBroker As String, ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String)
        sHandle = Advise(mcolOrderAdvices, sBroker, oNotify)
    End Sub

    Public Sub UnadviseOrderEvents(ByVal sBroker As String, ByVal sHandle As String)
        Unadvise(mcolOrderAdvices, sHandle)
    End Sub

    Public Sub AdviseOrderNotificationEvents(ByVal sBroker As String, ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String)
        sHandle = Advise(mcolOrderNotificationAdvices, sBroker, oNotify)
    End Sub

    Public Sub UnadviseOrderNotificationEvents(ByVal sBroker As String, ByVal sHandle As String)
        Unadvise(mcolOrderNotificationAdvices, sHandle)
    End Sub

    Public Sub AdvisePositionEvents(ByVal sBroker As String, ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String)
        sHandle = Advise(mcolPositionAdvices, sBroker, oNotify)
    End Sub

    Public Sub UnadvisePositionEvents(ByVal sBroker As String, ByVal sHandle As String)
        Unadvise(mcolPositionAdvices, sHandle)
    End Sub

    ''' <summary>
    ''' Tells the broker's advised objects of a connect (OnLogon with its result, then OnConnect
    ''' when it succeeded), a disconnect (OnDisconnect) or the server time becoming available
    ''' (QuotesOnLogon with its result). sName is the client's name, for the log.
    ''' </summary>
    Public Sub NotifyBrokerEvent(ByVal sBroker As String, ByVal sName As String, ByVal nEvent As enuBrokerEvent, ByVal bSucceeded As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
            modOTError.Log("{0} ({1}): {2} {3}", sName, sBroker, nEvent, bSucceeded)
            For Each oNotify As IBrokerEventsNotify In Advised(mcolBrokerAdvices, sBroker)
                Select Case nEvent
                    Case enuBrokerEvent.beConnect
                        oNotify.OnLogon(sBroker, bSucceeded)
                        If bSucceeded Then oNotify.OnConnect(sBroker)
                    Case enuBrokerEvent.beDisconnect
                        oNotify.OnDisconnect(sBroker)
                    Case enuBrokerEvent.beServerTimeAvailable
                        oNotify.QuotesOnLogon(sBroker, bSucceeded)
                End Select
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' aeAdd: AccountAdded; aeDelete: AccountRemoved; aeUpdate: AccountUpdated; aeSetDefault:
    ''' AccountDefaultChanged.
    ''' </summary>
    Public Sub NotifyAccountEvent(ByVal sBroker As String, ByVal nEvent As enuAccountEvent, ByVal oAccount As IAccount)
        Dim sNativeInfo As String = String.Empty

        Try
            For Each oNotify As IAccountEventsNotify In Advised(mcolAccountAdvices, sBroker)
                Select Case nEvent
                    Case enuAccountEvent.aeAdd : oNotify.AccountAdded(oAccount)
                    Case enuAccountEvent.aeDelete : oNotify.AccountRemoved(oAccount)
                    Case enuAccountEvent.aeUpdate : oNotify.AccountUpdated(oAccount)
                    Case enuAccountEvent.aeSetDefault : oNotify.AccountDefaultChanged(oAccount)
                End Select
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' oeAdd (a new open order): OrderSubmitted; oeUpdate (an open order changed):
    ''' OrderAcknowledged; oeDelete (the order left the open orders): OrderRemoved;
    ''' oeDeleteFromHist (raised once the finished order is put in the history): OrderHistoryAdded.
    ''' </summary>
    Public Sub NotifyOrderEvent(ByVal sBroker As String, ByVal nEvent As enuOrderEvent, ByVal oOrder As IOrder)
        Dim sNativeInfo As String = String.Empty

        Try
            For Each oNotify As IOrderEventsNotify In Advised(mcolOrderAdvices, sBroker)
                Select Case nEvent
                    Case enuOrderEvent.oeAdd : oNotify.OrderSubmitted(oOrder)
                    Case enuOrderEvent.oeUpdate : oNotify.OrderAcknowledged(oOrder)
                    Case enuOrderEvent.oeDelete : oNotify.OrderRemoved(oOrder)
                    Case enuOrderEvent.oeDeleteFromHist : oNotify.OrderHistoryAdded(oOrder)
                End Select
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' peAdd: PositionAdded; peDelete (the position closed): PositionRemoved; peUpdate:
    ''' PositionUpdated; peMove (the closed position put in the history): PositionHistoryAdded.
    ''' </summary>
    Public Sub NotifyPositionEvent(ByVal sBroker As String, ByVal nEvent As enuPositionEvent, ByVal oPosition As IPosition)
        Dim sNativeInfo As String = String.Empty

        Try
            For Each oNotify As IPositionEventsNotify In Advised(mcolPositionAdvices, sBroker)
                Select Case nEvent
                    Case enuPositionEvent.peAdd : oNotify.PositionAdded(oPosition)
                    Case enuPositionEvent.peDelete : oNotify.PositionRemoved(oPosition)
                    Case enuPositionEvent.peUpdate : oNotify.PositionUpdated(oPosition)
                    Case enuPositionEvent.peMove : oNotify.PositionHistoryAdded(oPosition)
                End Select
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the advice under a new handle and returns the handle.
    ''' </summary>
    Private Function Advise(ByVal colAdvices As Dictionary(Of String, CAdvice), ByVal sBroker As String, ByVal oNotify As Object) As String
        Dim sHandle As String = Guid.NewGuid().ToString()

        SyncLock colAdvices
            colAdvices.Add(sHandle, New CAdvice With {.sBroker = sBroker, .oNotify = oNotify})
        End SyncLock
        Return sHandle
    End Function

    ''' <summary>
    ''' Ends the advice of the handle; an unknown or empty handle changes nothing.
    ''' </summary>
    Private Sub Unadvise(ByVal colAdvices As Dictionary(Of String, CAdvice), ByVal sHandle As String)
        If String.IsNullOrEmpty(sHandle) Then Exit Sub
        SyncLock colAdvices
            colAdvices.Remove(sHandle)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The objects advised for the broker, copied so that one may unadvise while it is told.
    ''' </summary>
    Private Function Advised(ByVal colAdvices As Dictionary(Of String, CAdvice), ByVal sBroker As String) As List(Of Object)
        Dim colNotify As New List(Of Object)

        SyncLock colAdvices
            For Each oAdvice As CAdvice In colAdvices.Values
                If String.Equals(oAdvice.sBroker, sBroker, StringComparison.OrdinalIgnoreCase) AndAlso oAdvice.oNotify IsNot Nothing Then
                    colNotify.Add(oAdvice.oNotify)
                End If
            Next
        End SyncLock
        Return colNotify
    End Function

End Class
