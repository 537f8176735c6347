Imports System.IO
Imports VTBase70
Imports VTCore70
Imports VTUtility70
Imports Xunit

Public Class ProfileTests

    ''' <summary>
    ''' Imports two daily bars of sSymbol (US, NYSE) into the data store, so that a profile made
    ''' from the store holds the symbol.
    ''' </summary>
    Private Shared Sub ImportSymbol(ByVal oCore As CCoreLib, ByVal sSymbol As String)
        ' A unique temporary name keeps runs from sharing the import file. Each line is a date
        ' followed by six numbers.
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".csv")
        File.WriteAllLines(sFile, {"2020-01-02,10,11,9,10.5,1000,0", "2020-01-03,10.5,12,10,11,1200,0"})
        oCore.ImportDataFile(sFile, sSymbol, "US", "NYSE")
    End Sub

    <Fact>
    Public Sub AProfileMadeSavedAsAndReopenedKeepsItsSymbolsInTheirGroup()
        Dim oWorld As CWorld = Nothing
        Dim sBaseSymbol As String = Nothing, sName As String = Nothing, sCountry As String = Nothing
        Dim sExchange As String = Nothing, sGroup As String = Nothing
        Dim nSymbolType As enuSymbolType

        CoreTests.RunThroughCore(Sub(oCore)
                                     ' The symbol has to be in the store before the profile is
                                     ' made, or "Saved" would have no symbols.
                                     ImportSymbol(oCore, "AAA")
                                     ' "Saved" is made from the store. Save As then copies it to
                                     ' "Saved Copy". Opening one and then the other checks that
                                     ' both can be reopened.
                                     oCore.mnuFileNewClick("Saved")
                                     oCore.mnuFileSaveAsClick("Saved Copy")
                                     oCore.mnuFileOpenClick("Saved")
                                     oCore.mnuFileOpenClick("Saved Copy")
                                     ' Captured after the last open, so this is the "Saved Copy"
                                     ' world.
                                     oWorld = CType(modUtilityMain.goWorld, CWorld)
                                 End Sub)

        Assert.Equal("Saved Copy", oWorld.Name)
        ' The lower-case "aaa" still finds AAA, and the out arguments give back its base symbol,
        ' country, exchange and group.
        Assert.True(oWorld.FindSymbolEx("aaa", sBaseSymbol, sName, sCountry, sExchange, sGroup, nSymbolType))
        Assert.Equal({"AAA", "US", "NYSE"}, {sBaseSymbol, sCountry, sExchange})
        Assert.True(oWorld.GroupExists(sGroup))
        ' The group's real-time data group carries the same name.
        Assert.Equal(sGroup, oWorld.GetRTDataGroup(sGroup).Group)
        ' Save As left the original profile listed.
        Assert.True(modUtilityMain.goGlobals.gcolProfiles.ContainsKey("Saved"))
    End Sub

    <Fact>
    Public Sub TestProfilesCreatesOpensAndDeletesATestProfile()
        ' The menu item writes one log line per step, and the asserts below match them.
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuTestProfilesClick())

        Assert.Contains("Created Test Profiles: file present, listed True", sLog)
        Assert.Contains("Opened Test Profiles open, 1 symbols, groups All Symbols, timeframes DAILY", sLog)
        ' Deleting the test profile leaves the Standard profile open.
        Assert.Contains("Deleted Test Profiles: file absent, listed False; Standard open", sLog)
    End Sub

    <Fact>
    Public Sub TestFileMenusMakesOpensSavesAsAndDeletesATestProfile()
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuTestFileMenusClick())

        Assert.Contains("New: Test File Menus open, 1 symbols, groups All Symbols, timeframes DAILY, TESTDATA: 200 daily bars loaded", sLog)
        Assert.Contains("Open: Test File Menus open, 1 symbols", sLog)
        Assert.Contains("Save As: Test File Menus Copy open, 1 symbols, groups All Symbols, timeframes DAILY, TESTDATA: 200 daily bars loaded; Test File Menus: file present", sLog)
        ' The open profile is not deleted.
        Assert.Contains("Delete while open: Test File Menus Copy: file present, listed True", sLog)
        ' Both profiles are gone from disk and from the list, and Standard is open again.
        Assert.Contains("Delete: Test File Menus: file absent, listed False; Test File Menus Copy: file absent, listed False; Standard open", sLog)
    End Sub

    ''' <summary>
    ''' A profile made from the store analyses its symbol (data set 1, 300 daily bars) with the
    ''' standard strategy; the analysis writes the signal to the focus list, which shows it.
    ''' </summary>
    <Fact>
    Public Sub TheFocusListShowsTheSignalTheAnalysisWrote()
        ' Filled inside the callback and checked once the core has finished.
        Dim oTable As DataTable = Nothing

        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                Dim oDP As New VTVotingEngine70.CDP
                oDP.Initialize("VOTE", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, 0.01, enuPeriodicity.enuPeriodDaily, 1, Nothing, Nothing, Nothing, Nothing)
                ' 300 daily bars of data set 1, saved to the store under the RT mode so that the
                ' new profile picks VOTE up.
                Call New CTesting().CreateDataSet(1, oDP, 300, enuPeriodicity.enuPeriodDaily, 1, False)
                modUtilityMain.goGlobals.goLoadSave.SaveData("VOTE", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, "VOTE", String.Empty, enuProfileMode.enuRT, enuPeriodicity.enuPeriodDaily, 1, False, oDP.NumRec, oDP.ArrDate, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, oDP.ArrOpenInt, 0)
                ' Making the profile runs the analysis, which writes VOTE's signal to the focus
                ' list.
                oCore.mnuFileNewClick("Signals")
                Using oList As New frmFocusList("FocusList", String.Empty)
                    ' The grid is the form's first control. Its DataTable is taken before the form
                    ' is disposed.
                    oTable = CType(CType(oList.Controls(0), Windows.Forms.DataGridView).DataSource, DataTable)
                End Using
            End Sub)

        Assert.DoesNotContain("Error", sLog)
        ' Exactly one row, the profile's only symbol.
        Dim oRow As DataRow = Assert.Single(oTable.Rows.Cast(Of DataRow))
        Assert.Equal("VOTE", oRow(0))
        ' Column 2 holds the signal text.
        Assert.StartsWith("Long (", CStr(oRow(2)))
    End Sub

End Class
