Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBrokerageUI70

''' <summary>
''' The core's brokerage windows: Test > Alerts.
''' </summary>
Partial Public Class CCoreLib

    Private Const ALERT_TEST_TIMEOUT As Integer = 10

    ''' <summary>
    ''' Test > Alerts: shows the alert window as the trade-plan engine does, with a test title and
    ''' message and its countdown; the window closes itself when the countdown ends.
    ''' </summary>
    Public Sub mnuTestAlertsClick() Implements IVTMDIMain.mnuTestAlertsClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oAlert As New frmAlert
            oAlert.ShowAlert(TL("Test Alert"), TL("This is a test alert. It closes when the countdown ends."), ALERT_TEST_TIMEOUT)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
