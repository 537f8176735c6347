Option Strict Off
Option Explicit On

''' <summary>
''' The program's client of the OT web service: each call is handed to the web reference's proxy.
''' </summary>
Public Class COTWeb
    Implements IDisposable

    Private ReadOnly moService As New OTWebService.OTWebService

    ''' <summary>
    ''' Records at the service that a customer's live order was executed at a broker.
    ''' </summary>
    Public Function SetOrderExecution(ByVal dExecuted As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String) As Boolean
        Return moService.SetOrderExecution(dExecuted, nCustNum, sBroker, sAccountName)
    End Function

    ''' <summary>
    ''' Asks the service whether the registration codes of the user are valid; abValid tells it for
    ''' each code.
    ''' </summary>
    Public Function CheckRegCodes(ByVal sUserID As String, ByVal sPassword As String, ByVal asRegCodes() As String, ByRef abValid() As Boolean) As Boolean
        Return moService.CheckRegCodes(sUserID, sPassword, asRegCodes, abValid)
    End Function

    ''' <summary>
    ''' Asks the service for the latest release; False when it names none.
    ''' </summary>
    Public Function GetLatestRelease(ByRef sRelease As String, ByRef bPreRelease As Boolean) As Boolean
        Return moService.GetLatestRelease(sRelease, bPreRelease)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        moService.Dispose()
    End Sub

End Class
