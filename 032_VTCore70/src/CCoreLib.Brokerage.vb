Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70
Imports VTBrokerageUI70

''' <summary>
''' The core's brokerage: the broker manager, View > Brokerage and Positions, Test > Alerts.
''' </summary>
Partial Public Class CCoreLib

    Private Const ALERT_TEST_TIMEOUT As Integer = 10

    ''' <summary>
    ''' Makes the broker manager over this core's signal watch, the data of the analysis and this
    ''' core's host services (IOTUtility), which take the brokerage's notices.
    ''' </summary>
    Private Sub InitializeBrokerage()
        Dim oBrokerManager As VTBrokerageEngine70.CBrokerManager = VTBrokerageEngine70.CBrokerManager.Create()
        oBrokerManager.Initialize(Me, New VTProcess70.CDPMgr, Me, Me, Me, Me, Me, Me, 0)
        modUtilityMain.goBrokerManager = oBrokerManager
    End Sub

    ''' <summary>
    ''' View > Brokerage: opens the broker window on its accounts and orders, or closes it.
    ''' </summary>
    Public Sub mnuViewBrokerageClick() Implements IVTMDIMain.mnuViewBrokerageClick
        Dim bOpen As Boolean = ToggleBrokerWindow(False)
        moMainUI.mnuViewBrokerageChecked = bOpen
        If Not bOpen Then moMainUI.mnuViewPositionsChecked = False
    End Sub

    ''' <summary>
    ''' View > Positions: opens the broker window on its positions, or closes it.
    ''' </summary>
    Public Sub mnuViewPositionsClick() Implements IVTMDIMain.mnuViewPositionsClick
        Dim bOpen As Boolean = ToggleBrokerWindow(True)
        moMainUI.mnuViewPositionsChecked = bOpen
        If Not bOpen Then moMainUI.mnuViewBrokerageChecked = False
    End Sub

    ''' <summary>
    ''' Closes the broker window when it is open, else opens it on the tab asked; whether it is
    ''' open now.
    ''' </summary>
    Private Function ToggleBrokerWindow(ByVal bPositions As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oBrokerManager As VTBrokerageEngine70.CBrokerManager = CType(modUtilityMain.goBrokerManager, VTBrokerageEngine70.CBrokerManager)
            If oBrokerManager.WindowVisible Then
                oBrokerManager.HideWindow()
            ElseIf bPositions Then
                oBrokerManager.ShowPositionInfo()
            Else
                oBrokerManager.ShowAccountInfo()
            End If
            Return oBrokerManager.WindowVisible
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Function

    ''' <summary>
    ''' File > Print Reports: the brokerage reports of the broker manager's ReportBroker: its
    ''' accounts, then each account's positions closed this year, each in the report window.
    ''' </summary>
    Public Sub mnuPrintReportsClick() Implements IVTMDIMain.mnuPrintReportsClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oBrokerManager As VTBrokerageEngine70.CBrokerManager = CType(modUtilityMain.goBrokerManager, VTBrokerageEngine70.CBrokerManager)
            If Not oBrokerManager.GenerateReport(Nothing, enuReportTypes.enuPortfolioAccountSummary, String.Empty, Today, Today, False, True) Then
                ReportTest(TL("Print Reports"), TL("No broker is connected."))
                Exit Sub
            End If
            For Each oAccount As IAccount In oBrokerManager.ReportBroker.AccountCollection.Accounts
                oBrokerManager.GenerateReport(Nothing, enuReportTypes.enuPortfolioClosedPositions, oAccount.AccountName, New Date(Today.Year, 1, 1), Today, False, True)
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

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
