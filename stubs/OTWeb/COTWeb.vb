' A stand-in for the client of the maker's web service (the OT web service behind 024's proxy
' fragment), which cannot be had here: there is no server and its address is unknown. It sends
' nothing anywhere; each call answers that nothing was reported.
Option Strict On
Option Explicit On

Public Class COTWeb
    Implements IDisposable

    ''' <summary>
    ''' The service records that a customer's live order was executed at a broker. Nothing is sent
    ''' here, so the execution is never recorded: always False.
    ''' </summary>
    Public Function SetOrderExecution(ByVal dExecuted As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' No connection is held, so there is nothing to release.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
    End Sub

End Class
