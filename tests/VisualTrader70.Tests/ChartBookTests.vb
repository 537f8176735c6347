Imports VTCore70
Imports VTUtility70
Imports Xunit

''' <summary>
''' Tests of the chart book menu actions run through the core, checked against the log they write.
''' </summary>
Public Class ChartBookTests

    <Fact>
    Public Sub TestChartBookReopensTwoPagesAndOpensTheirCharts()
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuTestChartBookClick())

        Assert.Contains("Chart book: Made: 2 pages", sLog)
        Assert.Contains("Reopened: 2 pages", sLog)
        Assert.Contains("Page Daily: 1 of 1 charts open", sLog)
        Assert.Contains("Page 15 minutes: 1 of 1 charts open", sLog)
        ' One "TESTDATA - <name>: 200 or 201 bars" line per page's chart; [^:\r\n]+ keeps each
        ' match within one line and before the colon.
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(sLog, "TESTDATA - [^:\r\n]+: 20[01] bars").Count)
        Assert.DoesNotContain("Error", sLog)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheCurrentPageAndKeepsTheLastOne()
        Dim asPages() As String = Nothing
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore)
                                                          ' The new page becomes the current one and the first
                                                          ' delete removes it; the second delete targets the
                                                          ' only page left and is refused.
                                                          oCore.mnuPopupChartBookNewPageClick()
                                                          oCore.mnuPopupChartBookDeleteClick()
                                                          oCore.mnuPopupChartBookDeleteClick()
                                                          Dim oBook As New CBook With {.Name = "Chart Book"}
                                                          ' The book is reloaded from the ini settings, so the
                                                          ' asserted pages are the saved ones.
                                                          oBook.Load(modUtilityMain.goGlobals.goIni)
                                                          asPages = oBook.Pages.ConvertAll(Function(o) o.Name).ToArray
                                                      End Sub)

        ' The new page was the current one: the first page is left, and is not deleted.
        Assert.Equal({"Page 1"}, asPages)
        Assert.Contains("Chart book: The last page of the book can't be deleted", sLog)
    End Sub

End Class
