Imports VTBase70
Imports VTUtility70
Imports Xunit

Public Class HelpTests

    <Fact>
    Public Sub TestHelpContentsReportsItsMissingDocument()
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuHelpContentsClick())

        Assert.Matches("Help: The file .*Help.Contents\.htm is missing\.", sLog)
    End Sub

    ''' <summary>
    ''' Registration keeps the login; the web service refuses the codes, so the licence check
    ''' authorizes nothing and the program says it is not registered.
    ''' </summary>
    <Fact>
    Public Sub RegistrationIsRefusedAndTheLicenceAuthorizesNothing()
        Dim bRegistered As Boolean = True
        Dim sUserID As String = Nothing
        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                bRegistered = oCore.Register("trader", "secret", {"ABCD-1234-EFGH"})
                sUserID = goGlobals.goIni.LoadData("Registration", "UserID", String.Empty)
            End Sub)
        Dim oSecurity As New CSecurity

        Assert.False(bRegistered)
        Assert.Equal({False, False, False}, {oSecurity.AuthorizedRT, oSecurity.AuthorizedOptionsModule, oSecurity.AuthorizedPairTrader})
        Assert.Equal("trader", sUserID)
        Assert.Contains("Help: The registration codes were refused. VisualTrader is not registered.", sLog)
    End Sub

    ''' <summary>
    ''' What's New offers only a release newer than the program's 7.0.2 build 29; with the same
    ''' release the program reports that it is up to date.
    ''' </summary>
    <Fact>
    Public Sub WhatsNewOffersOnlyANewerRelease()
        Dim abNewer As New List(Of Boolean)
        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                For Each sRelease As String In {"7.0.2.30", "7.0.2.29"}
                    goGlobals.goIni.SaveData("WebService", "LatestRelease", sRelease)
                    abNewer.Add(oCore.NewerRelease(String.Empty, False))
                Next
                oCore.mnuWhatsNewClick()
            End Sub)

        Assert.Equal({True, False}, abNewer)
        Assert.Contains("Help: VisualTrader 7.0.2.29 is up to date.", sLog)
    End Sub

End Class
