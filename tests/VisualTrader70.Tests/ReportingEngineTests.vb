Imports System.Data
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports VTBase70
Imports VTCore70
Imports VTReportingEngine70
Imports VTUtility70
Imports Xunit

Public Class ReportingEngineTests

    <Fact>
    Public Sub ReportViewerSortsTheRowsByTheChosenFieldBothWaysAndKeepsTheParameters()
        ' Rows go in as Beta, Alpha, Gamma, so any ordering the viewer shows comes from its own
        ' sorting.
        Dim oTable As New DataTable
        Dim oReport As New CReportBrokerageAccounts
        Dim colSortFields As New SortedList

        oTable.Columns.Add("AccountName", GetType(String))
        oTable.Columns.Add("Balance", GetType(Double))
        oTable.Rows.Add("Beta", 300.0)
        oTable.Rows.Add("Alpha", 500.0)
        oTable.Rows.Add("Gamma", 100.0)
        oReport.SetDataSource(oTable)
        oReport.SetParameterValue("REPORT_TITLE", "Accounts")
        ' A SortedList orders by key, so AccountName is index 0 and Balance is index 1 in
        ' lstSortFields.
        colSortFields.Add("AccountName", "Account")
        colSortFields.Add("Balance", "Balance")

        Using frm As New frmReport
            frm.Initialize(enuReportTypes.enuPortfolioAccountSummary, oReport, "Accounts", colSortFields)
            ' The default sort is by the first field, ascending.
            Assert.Equal(New String() {"Alpha", "Beta", "Gamma"}, Names(frm))

            frm.lstSortFields.SelectedIndex = 1
            ' Index 1 sorts by Balance ascending: Gamma 100, Beta 300, Alpha 500.
            Assert.Equal(New String() {"Gamma", "Beta", "Alpha"}, Names(frm))

            frm.lstDirection.SelectedIndex = 1
            ' Index 1 of lstDirection reverses the order: Balance descending gives Alpha, Beta,
            ' Gamma.
            Assert.Equal(New String() {"Alpha", "Beta", "Gamma"}, Names(frm))
            ' The title set before Initialize survives both re-sorts.
            Assert.Equal("Accounts", oReport.ParameterFields(0).CurrentValues(0))
        End Using
    End Sub

    Private Shared Function Names(ByVal frm As frmReport) As String()
        ' The rows are read through the viewer's report source, in the order the viewer holds
        ' them.
        Dim oRows As DataView = CType(frm.crvReport.ReportSource, ReportDocument).Rows
        Dim asNames(oRows.Count - 1) As String

        For nRow As Integer = 0 To oRows.Count - 1
            asNames(nRow) = CStr(oRows(nRow)("AccountName"))
        Next nRow
        Return asNames
    End Function

    <Fact>
    Public Sub ReportingEngineErrorHandlingTestFromTheCoreLogsMinusOneSolvedAndMinusTwoUnsolved()
        ' A fresh application folder means the log read below holds only this run.
        Dim sAppPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim oCore As New CCoreLib

        Directory.CreateDirectory(sAppPath)
        oCore.PreInit(sAppPath, String.Empty)
        modUtilityMain.gbAutoTesting = True
        ' The "solved" item runs first and the "unsolved" one second; the log is expected to show
        ' error -1 and error -2.
        oCore.mnuTestErrorHandlingReportingEngineSolvedClick()
        oCore.mnuTestErrorHandlingReportingEngineUnsolvedClick()

        Dim sLog As String = File.ReadAllText(Path.Combine(sAppPath, "VisualTrader.log"))
        Assert.Contains("Error -1: Testing error handling", sLog)
        Assert.Contains("Error -2: Testing error handling", sLog)
        ' The entries name the method that raised them.
        Assert.Contains("CReportingEngineLib.TestErrorHandling", sLog)
    End Sub

End Class
