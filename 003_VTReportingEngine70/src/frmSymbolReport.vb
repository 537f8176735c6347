' Shows a report for one symbol at a time, chosen from a list, and keeps the window's state and
' position in an INI-style store between sessions. A caller must use one of the three Initialize
' overloads first. Each overload sets the title, keeps a report provider, records the report type
' and binds the symbol array to the list. When the selection changes to a different symbol, the
' handler asks the kept provider for that symbol's report and hands it to the viewer. Load and
' Closing read and write the same section key, and each handler catches only exceptions that
' FilterNativeException accepts, logging them with the native stack text.
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

Friend Class frmSymbolReport

    Private INI_DB As String = "OT.otd"
    Private INI_TABLE As String = "INI"
    Private INI_ITEM_WINDOW_STATE As String = "WindowState"
    Private REPORT_NAME As String = "SymbolPerformanceReports"

    Private moPerfDetail As CPerformanceDetail
    Private moPerfSummary As CPerformanceSummary
    Private moEquity As CEquity

    Private mnReportType As VTBase70.enuReportTypes
    ''' <summary>
    ''' Built by a field initializer when the form is constructed, so INI_DB must stay declared
    ''' above it to already hold its value at that point.
    ''' </summary>
    Private msINI_PATH As String = AppPath() & "\" & INI_DB
    ''' <summary>
    ''' Starts as Nothing, so the first selection loads a report; it changes only after a report is
    ''' assigned, so a failed load leaves it as it was and selecting the same symbol again retries.
    ''' </summary>
    Private msCurrentSymbol As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.Icon = New System.Drawing.Icon(AppPath() & "\Bitmaps\VisualTrader.ico")

    End Sub

    Private Sub frmReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Const PROC_NAME As String = "frmReport_Load"
        Const WINDOW_NAME As String = PROC_NAME

        Dim sNativeStack As String = String.Empty

        Try
            'get window position, configure form to user preferences
            Dim ini As New CIni(msINI_PATH, INI_TABLE)
            Dim sItem As String
            Dim sSection As String
            Dim eState As FormWindowState

            ' Load and Closing build this key the same way; changing it in only one of them means
            ' saved settings are no longer found.
            sSection = Me.Name & "_" & REPORT_NAME
            sItem = INI_ITEM_WINDOW_STATE
            ' With nothing saved the form opens maximized; only a saved Normal state restores the
            ' stored position and size, and any other value maximizes the form.
            eState = ini.LoadData(sSection, sItem, FormWindowState.Maximized)
            If eState = FormWindowState.Normal Then
                Call ini.RestoreFormPosition(Me, sSection, Me.Location, Me.Size)
                Call ini.Dispose()
                Me.WindowState = eState
            Else
                Me.WindowState = FormWindowState.Maximized
            End If
            Call ini.Dispose()
            ini = Nothing

            'done
            Call goMouse.Done()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub frmReport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Const PROC_NAME As String = "frmReport_Closing"
        Const WINDOW_NAME As String = PROC_NAME

        Dim sNativeStack As String = String.Empty

        Try
            'save window position
            Dim ini As New CIni(msINI_PATH, INI_TABLE)

            Dim sItem As String
            Dim sSection As String

            sSection = Me.Name & "_" & REPORT_NAME
            ' A minimized window saves nothing, so the state and position saved earlier stay in
            ' place for the next load.
            If Me.WindowState <> System.Windows.Forms.FormWindowState.Minimized Then
                'save window state
                sItem = INI_ITEM_WINDOW_STATE
                Call ini.SaveData(sSection, sItem, Me.WindowState)

                'save visible and position only from normal state
                Call ini.SaveFormPosition(Me, sSection)
            End If

            Call ini.Dispose()
            ini = Nothing

            'done
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub lstSymbols_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSymbols.SelectedIndexChanged
        Const PROC_NAME As String = "lstSymbols_SelectedIndexChanged"
        Const WINDOW_NAME As String = PROC_NAME

        Dim sNativeStack As String = String.Empty

        Try
            Dim sSymbol As String

            sSymbol = lstSymbols.Items(lstSymbols.SelectedIndex)

            ' The text comparison ignores case, so picking "abc" right after "ABC" does not
            ' rebuild the report, and reselecting the current item does nothing.
            If StrComp(sSymbol, msCurrentSymbol, CompareMethod.Text) <> 0 Then

                Call goMouse.Busy()

                ' A report type without a case here leaves the viewer showing its previous report,
                ' while the symbol is still recorded as current.
                Select Case mnReportType

                    Case enuReportTypes.enuSymbolPerformanceDetail
                        crvReport.ReportSource = moPerfDetail.GetSymbolReport(sSymbol)

                    Case enuReportTypes.enuSymbolPerformanceSummary
                        crvReport.ReportSource = moPerfSummary.GetSymbolReport(sSymbol)

                End Select

                msCurrentSymbol = sSymbol

                Call goMouse.Done()

            End If

            'done
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    Public Sub Initialize(ByVal oPerfDetail As CPerformanceDetail, ByVal asSymbols() As String)
        Me.Text = TL("Symbol Performance Detail Viewer")
        moPerfDetail = oPerfDetail
        mnReportType = enuReportTypes.enuSymbolPerformanceDetail
        ' Bound last, so any selection event the binding raises finds the provider and report type
        ' already set.
        lstSymbols.DataSource = asSymbols
    End Sub

    Public Sub Initialize(ByVal oPerfSummary As CPerformanceSummary, ByVal asSymbols() As String)
        Me.Text = TL("Symbol Performance Summary Viewer")
        moPerfSummary = oPerfSummary
        mnReportType = enuReportTypes.enuSymbolPerformanceSummary
        ' Only the summary and equity overloads turn drill-down off; the detail overload keeps the
        ' viewer's default.
        crvReport.EnableDrillDown = False
        lstSymbols.DataSource = asSymbols
    End Sub

    Public Sub Initialize(ByVal oEquity As CEquity, ByVal asSymbols() As String)
        Me.Text = TL("Symbol Performance Summary Viewer")
        moEquity = oEquity
        mnReportType = enuReportTypes.enuSymbolPortfolioSimulation
        crvReport.EnableDrillDown = False
        lstSymbols.DataSource = asSymbols
    End Sub

    Protected Overrides Sub TranslateForm()

        ' Tooltip texts go through TL, the same way the form title does in Initialize.
        ToolTip1.SetToolTip(lstSymbols, TL("List of symbols you can view detailed performance reports on."))
        ToolTip1.SetToolTip(crvReport, TL("Report document."))

    End Sub
End Class
