Imports System.IO
Imports VTBase70
Imports VTCore70
Imports VTUtility70
Imports Xunit

''' <summary>
''' Each test works through the core with a window or dialog of the program and checks what the core
''' changed in it, in the settings or on disk.
''' </summary>
Public Class ToolsTests

    ''' <summary>
    ''' The Tools menu opening in the main window offers Initialize Datafeed until the feed is
    ''' connected, Disconnect after, and the geometry server item that switches the server.
    ''' </summary>
    <Fact>
    Public Sub ToolsMenuOffersTheItemsThatFitTheFeedAndTheGeometryServer()
        Dim frm As VisualTrader70.mdiMain = Nothing
        Dim abBefore() As Boolean = Nothing
        Dim abAfter() As Boolean = Nothing

        CoreTests.RunThroughCore(
            Sub(oCore)
                frm = New VisualTrader70.mdiMain
                ' The window is set as the core's main UI without Init or Show, since only the
                ' enabled and available states of its Tools items are read.
                oCore.moMainUI = frm
                ' With the geometry server on, the Tools menu should hide Enable and offer
                ' Disable; the second pass turns it off to get the reverse.
                goGlobals.GeometryServer = True
                oCore.mnuToolsClick()
                ' Order of the flags: Initialize Datafeed enabled, Disconnect enabled, Enable
                ' Geometry Server available, Disable Geometry Server available.
                abBefore = {frm.mnuToolsInitializeDatafeed.Enabled, frm.mnuToolsDisconnect.Enabled, frm.mnuToolsEnableGeometryServer.Available, frm.mnuToolsDisableGeometryServer.Available}
                ' The feed is connected here, so the second Tools click should enable Disconnect
                ' and disable Initialize Datafeed.
                oCore.mnuToolsInitializeDatafeedClick()
                goGlobals.GeometryServer = False
                oCore.mnuToolsClick()
                abAfter = {frm.mnuToolsInitializeDatafeed.Enabled, frm.mnuToolsDisconnect.Enabled, frm.mnuToolsEnableGeometryServer.Available, frm.mnuToolsDisableGeometryServer.Available}
                ' Disconnects so that the feed does not stay connected after the core run ends.
                oCore.mnuToolsDisconnectClick()
            End Sub)
        frm.Dispose()

        Assert.Equal({True, False, False, True}, abBefore)
        Assert.Equal({False, True, True, False}, abAfter)
    End Sub

    ''' <summary>
    ''' Import Prior Settings copies every entry of a prior installation's settings database into
    ''' this one's and counts them; a folder without a settings database imports nothing.
    ''' </summary>
    <Fact>
    Public Sub ImportPriorSettingsCopiesThePriorInstallationsEntries()
        Dim sPrior As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim nCount As Integer, nMissing As Integer
        Dim sServer As String = Nothing, nPort As Integer

        Directory.CreateDirectory(sPrior)
        ' Writes two entries into the prior folder's settings file, in INI format; Using disposes
        ' the writer before the import runs.
        Using oIni As New CIni(sPrior & "\VisualTrader.otd", "INI")
            oIni.SaveData("Server", "Host", "prior.example")
            oIni.SaveData("Server", "Port", 8123)
        End Using
        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                Using frm As New frmImportSettings
                    ' Returns the number of entries copied, 2 here. The temp folder has no
                    ' settings database, so the second call returns -1.
                    nCount = frm.ImportSettings(sPrior)
                    nMissing = frm.ImportSettings(Path.GetTempPath())
                End Using
                ' Reads the entries back from this installation's settings to check that both the
                ' string and the number were copied.
                sServer = goGlobals.goIni.LoadData("Server", "Host", String.Empty)
                nPort = goGlobals.goIni.LoadData("Server", "Port", 0)
            End Sub)

        Assert.Equal(2, nCount)
        Assert.Equal("prior.example", sServer)
        Assert.Equal(8123, nPort)
        Assert.Equal(-1, nMissing)
        Assert.Contains("Import prior settings: 2 settings imported from " & sPrior, sLog)
        Assert.Contains("Import prior settings: File not found", sLog)
    End Sub

    ''' <summary>
    ''' Tools > Options shows the settings table's groups folder; a folder given there and accepted
    ''' is saved and the custom groups move to it.
    ''' </summary>
    <Fact>
    Public Sub OptionsSavesTheGroupsFolderGivenAndMovesTheGroupsThere()
        ' The folder is not created here, so the final Directory.Exists shows that accepting
        ' Options made it.
        Dim sGroups As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim sShown As String = Nothing, sSaved As String = Nothing
        ' Polls every 100 ms for the Options dialog. Its ticks run while the menu click is still
        ' open, and the settings are read only after that call returns.
        Dim oTimer As New Windows.Forms.Timer With {.Interval = 100}

        AddHandler oTimer.Tick,
            Sub()
                For Each frm As Windows.Forms.Form In Windows.Forms.Application.OpenForms
                    If TypeOf frm Is frmOptions Then
                        ' Stops polling first so that the dialog is acted on only once.
                        oTimer.Stop()
                        ' Finds the groups folder box by its position among the form's controls,
                        ' so changing the control order on frmOptions breaks this test.
                        Dim txtGroups As Windows.Forms.Control = frm.Controls(5)
                        sShown = txtGroups.Text
                        txtGroups.Text = sGroups
                        ' Accepting through the form's AcceptButton saves the folder; the CType
                        ' throws if that button is not a Button.
                        CType(frm.AcceptButton, Windows.Forms.Button).PerformClick()
                        Exit For
                    End If
                Next
            End Sub
        CoreTests.RunThroughCore(
            Sub(oCore)
                ' The timer must start before the click, since the click does not return until the
                ' dialog is done.
                oTimer.Start()
                oCore.mnuToolsOptionsClick()
                sSaved = goGlobals.goIni.LoadData("Groups", "Location", String.Empty)
            End Sub)
        oTimer.Dispose()

        ' The folder shown at first is the current groups location, which should end in "Groups".
        Assert.EndsWith("Groups", sShown)
        Assert.Equal(sGroups, sSaved)
        Assert.True(Directory.Exists(sGroups))
    End Sub

End Class
