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
                                     ImportSymbol(oCore, "AAA")
                                     oCore.mnuFileNewClick("Saved")
                                     oCore.mnuFileSaveAsClick("Saved Copy")
                                     oCore.mnuFileOpenClick("Saved")
                                     oCore.mnuFileOpenClick("Saved Copy")
                                     oWorld = CType(modUtilityMain.goWorld, CWorld)
                                 End Sub)

        Assert.Equal("Saved Copy", oWorld.Name)
        Assert.True(oWorld.FindSymbolEx("aaa", sBaseSymbol, sName, sCountry, sExchange, sGroup, nSymbolType))
        Assert.Equal({"AAA", "US", "NYSE"}, {sBaseSymbol, sCountry, sExchange})
        Assert.True(oWorld.GroupExists(sGroup))
        Assert.Equal(sGroup, oWorld.GetRTDataGroup(sGroup).Group)
        Assert.True(modUtilityMain.goGlobals.gcolProfiles.ContainsKey("Saved"))
    End Sub

    <Fact>
    Public Sub TestFileMenusMakesOpensSavesAsAndDeletesATestProfile()
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore) oCore.mnuTestFileMenusClick())

        Assert.Contains("New: Test File Menus open, 1 symbols, groups All Symbols, timeframes DAILY, TESTDATA: 200 daily bars loaded", sLog)
        Assert.Contains("Open: Test File Menus open, 1 symbols", sLog)
        Assert.Contains("Save As: Test File Menus Copy open, 1 symbols, groups All Symbols, timeframes DAILY, TESTDATA: 200 daily bars loaded; Test File Menus: file present", sLog)
        ' The open profile is not deleted.
        Assert.Contains("Delete while open: Test File Menus Copy: file present, listed True", sLog)
        Assert.Contains("Delete: Test File Menus: file absent, listed False; Test File Menus Copy: file absent, listed False; Standard open", sLog)
    End Sub

    <Fact>
    Public Sub ASymbolsSignalFieldsReachItsFocusListRowAtEndUpdate()
        Dim oSignal As Object = Nothing
        Dim oSignalEnd As Object = Nothing
        Dim oStrategy As Object = Nothing

        CoreTests.RunThroughCore(Sub(oCore)
                                     ImportSymbol(oCore, "BBB")
                                     oCore.mnuFileNewClick("Signals")
                                     Dim oSymbol As New VTProcess70.CSymbol
                                     oSymbol.Initialize("BBB", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                                     oSymbol.BeginUpdate()
                                     oSymbol.SetLong("d_Signal", 7)
                                     oSymbol.SetString("d_Strategy", "Test")
                                     oSignal = ReadFocusList("d_Signal")
                                     oSymbol.EndUpdate()
                                     oSignalEnd = ReadFocusList("d_Signal")
                                     oStrategy = ReadFocusList("d_Strategy")
                                 End Sub)

        Assert.IsType(Of DBNull)(oSignal)
        Assert.Equal(7, CInt(oSignalEnd))
        Assert.Equal("Test", oStrategy)
    End Sub

    Private Shared Function ReadFocusList(ByVal sField As String) As Object
        Dim rs As DAO.Recordset = modUtilityMain.goGlobals.gdbProfile.OpenRecordset("FocusList")
        ReadFocusList = rs.Fields(sField).Value
        rs.Close()
    End Function

End Class
