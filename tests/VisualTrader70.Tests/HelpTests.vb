Imports Xunit

Public Class HelpTests

    <Fact>
    Public Sub TestHelpContentsReportsItsMissingDocument()
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuHelpContentsClick())

        Assert.Matches("Help: The file .*Help.Contents\.htm is missing\.", sLog)
    End Sub

End Class
