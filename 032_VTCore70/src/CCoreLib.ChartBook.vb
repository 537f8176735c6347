Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's chart book: the chart-book popups on its current page, and Test > Chart book.
''' </summary>
Partial Public Class CCoreLib

    Private Const CHART_BOOK_NAME As String = "Chart Book"
    Private Const CHART_BOOK_TEST_NAME As String = "Test"

    ''' <summary>
    ''' The chart book of the popups, read from the settings database at first use.
    ''' </summary>
    Private moBook As CBook
    ''' <summary>
    ''' The index of the book's current page.
    ''' </summary>
    Private mnBookPage As Integer

    ''' <summary>
    ''' The chart book kept under CHART_BOOK_NAME, with a first page when none is kept.
    ''' </summary>
    Private Function ChartBook() As CBook
        If moBook Is Nothing Then
            moBook = New CBook With {.Name = CHART_BOOK_NAME}
            moBook.Load(goGlobals.goIni)
            If moBook.Pages.Count = 0 Then moBook.AddPage(TL("Page %1", 1))
        End If
        Return moBook
    End Function

    ''' <summary>
    ''' Closes the current page's chart windows and opens page nPage's, which becomes the current
    ''' page.
    ''' </summary>
    Private Sub ShowBookPage(ByVal nPage As Integer)
        If mnBookPage < moBook.Pages.Count Then moBook.Pages(mnBookPage).Hide()
        mnBookPage = nPage
        moBook.Pages(nPage).Show(TryCast(moMainUI, Form))
    End Sub

    ''' <summary>
    ''' Adds the chart of the active chart window (else of the core's chart window) to the current
    ''' page.
    ''' </summary>
    Public Sub mnuPopupChartBookAddClick() Implements IVTMDIMain.mnuPopupChartBookAddClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim frm As frmChart = Nothing
            If Not moMainUI Is Nothing Then frm = TryCast(CType(moMainUI, Form).ActiveMdiChild, frmChart)
            If frm Is Nothing Then frm = mfrmChart
            If frm Is Nothing Then
                ReportTest(TL("Chart book"), TL("No chart is open"))
                Exit Sub
            End If
            ChartBook().Pages(mnBookPage).AddChart(frm.RTData.Symbol, frm.RTData.Country, frm.RTData.Exchange, frm.RTData.SymbolType, frm.Periodicity, frm.Compression)
            moBook.Save(goGlobals.goIni)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' A new empty page at the end of the book, shown.
    ''' </summary>
    Public Sub mnuPopupChartBookNewPageClick() Implements IVTMDIMain.mnuPopupChartBookNewPageClick
        Dim sNativeInfo As String = String.Empty
        Try
            ChartBook().AddPage(TL("Page %1", moBook.Pages.Count + 1))
            moBook.Save(goGlobals.goIni)
            ShowBookPage(moBook.Pages.Count - 1)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the current page and shows the one before it; the book's last page stays.
    ''' </summary>
    Public Sub mnuPopupChartBookDeleteClick() Implements IVTMDIMain.mnuPopupChartBookDeleteClick
        Dim sNativeInfo As String = String.Empty
        Try
            If ChartBook().Pages.Count = 1 Then
                ReportTest(TL("Chart book"), TL("The last page of the book can't be deleted"))
                Exit Sub
            End If
            moBook.Pages(mnBookPage).Hide()
            moBook.Pages.RemoveAt(mnBookPage)
            moBook.Save(goGlobals.goIni)
            ShowBookPage(Math.Max(0, mnBookPage - 1))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Renames the current page to the name typed.
    ''' </summary>
    Public Sub mnuPopupChartBookRenameClick() Implements IVTMDIMain.mnuPopupChartBookRenameClick
        Dim sNativeInfo As String = String.Empty
        Try
            If gbAutoTesting Then Exit Sub
            Dim oPage As CPage = ChartBook().Pages(mnBookPage)
            Dim sName As String = InputBox(TL("Name of the page:"), TL("Rename page"), oPage.Name).Trim
            If sName.Length = 0 Then Exit Sub
            oPage.Name = sName
            moBook.Save(goGlobals.goIni)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' A new page at the end of the book with the current page's charts, shown.
    ''' </summary>
    Public Sub mnuPopupChartBookCopyLayoutClick() Implements IVTMDIMain.mnuPopupChartBookCopyLayoutClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oPage As CPage = ChartBook().Pages(mnBookPage)
            moBook.AddPage(TL("%1 (copy)", oPage.Name)).Charts.AddRange(oPage.Charts)
            moBook.Save(goGlobals.goIni)
            ShowBookPage(moBook.Pages.Count - 1)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the current page's chart windows (opened first when the page is not shown), a sheet
    ''' a window.
    ''' </summary>
    Public Sub mnuPopupChartBookPrintClick() Implements IVTMDIMain.mnuPopupChartBookPrintClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oPage As CPage = ChartBook().Pages(mnBookPage)
            If oPage.Windows.Count = 0 Then ShowBookPage(mnBookPage)
            If oPage.Windows.Count = 0 Then
                ReportTest(TL("Chart book"), TL("Page %1 holds no chart", oPage.Name))
                Exit Sub
            End If
            If PrinterSettings.InstalledPrinters.Count = 0 Then
                ReportTest(TL("Chart book"), TL("No printer is installed"))
                Exit Sub
            End If
            Dim nWindow As Integer = 0
            Using oDoc As New PrintDocument
                oDoc.DocumentName = oPage.Name
                AddHandler oDoc.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                               PrintChartWindow(oPage.Windows(nWindow), e)
                                               nWindow += 1
                                               e.HasMorePages = nWindow < oPage.Windows.Count
                                           End Sub
                oDoc.Print()
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the image of the chart window's client area in the sheet's margins, as large as they
    ''' let it be.
    ''' </summary>
    Private Shared Sub PrintChartWindow(ByVal frm As frmChart, ByVal e As PrintPageEventArgs)
        frm.Redraw()
        Using oImage As New Bitmap(frm.ClientSize.Width, frm.ClientSize.Height)
            For Each oControl As Control In frm.Controls
                oControl.DrawToBitmap(oImage, oControl.Bounds)
            Next
            Dim fScale As Single = Math.Min(e.MarginBounds.Width / oImage.Width, e.MarginBounds.Height / oImage.Height)
            e.Graphics.DrawImage(oImage, e.MarginBounds.Left, e.MarginBounds.Top, oImage.Width * fScale, oImage.Height * fScale)
        End Using
    End Sub

    ''' <summary>
    ''' Test > Chart book: a book of two pages, the test symbol's daily and 15-minute charts, saved
    ''' to the settings database, reopened from it and each reopened page shown; reports what each
    ''' step found.
    ''' </summary>
    Public Sub mnuTestChartBookClick() Implements IVTMDIMain.mnuTestChartBookClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oBook As New CBook With {.Name = CHART_BOOK_TEST_NAME}
            Dim sResult As String

            WriteTestData(enuPeriodicity.enuPeriodDaily, 1)
            WriteTestData(enuPeriodicity.enuPeriodMinutes, 15)
            oBook.AddPage(TL("Daily")).AddChart(TEST_SYMBOL, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1)
            oBook.AddPage(TL("15 minutes")).AddChart(TEST_SYMBOL, CTesting.TEST_COUNTRY, CTesting.TEST_EXCHANGE, enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodMinutes, 15)
            sResult = TL("Made: %1 pages", oBook.Pages.Count)
            oBook.Save(goGlobals.goIni)
            sResult &= vbCrLf & TL("Saved")

            oBook = New CBook With {.Name = CHART_BOOK_TEST_NAME}
            oBook.Load(goGlobals.goIni)
            sResult &= vbCrLf & TL("Reopened: %1 pages", oBook.Pages.Count)
            For Each oPage As CPage In oBook.Pages
                oPage.Show(TryCast(moMainUI, Form))
                sResult &= vbCrLf & TL("Page %1: %2 of %3 charts open", oPage.Name, oPage.Windows.Count, oPage.Charts.Count)
                For Each frm As frmChart In oPage.Windows
                    sResult &= vbCrLf & TL("  %1: %2 bars", frm.Text, frm.RTData.DP(frm.Periodicity, frm.Compression).NumRec)
                Next
                oPage.Hide()
            Next
            ReportTest(TL("Chart book"), sResult)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
