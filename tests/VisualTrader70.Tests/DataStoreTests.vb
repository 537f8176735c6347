Imports System.IO
Imports FenreTec
Imports VTBase70
Imports Xunit

''' <summary>
''' Tests of CLoadSaveCSV saving, appending and loading, and of importing a CSV file through the
''' core into the program's store.
''' </summary>
Public Class DataStoreTests

    <Fact>
    Public Sub AppendedBarReplacesTheStoredBarOfItsDate()
        ' A new temporary folder per test means no earlier data is in the store.
        Dim oStore As New CLoadSaveCSV(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N")))
        Dim adDate() As Date = Nothing, afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing, dLastUpdated As Date

        oStore.Initialize()
        ' Five bars dated 1/5 to 1/9, each closing at 10.5.
        Assert.Equal(5, SaveBars(oStore, False, #1/5/2015#, 5, 10.5!))
        ' Appending 1/9 and 1/10: 1/9 replaces the stored bar and 1/10 is added, giving 6.
        Assert.Equal(6, SaveBars(oStore, True, #1/9/2015#, 2, 20.25!))

        ' With 0 and Nothing for the count and date arguments, all six stored bars come back.
        Assert.Equal(6, oStore.LoadData("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, "", enuProfileMode.enuEOD, 0, Nothing, _
                                        enuPeriodicity.enuPeriodDaily, 1, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated))
        Assert.Equal(6, afClose.Length)
        ' Index 3 (1/8) keeps 10.5, while index 4 (1/9) now holds the appended 20.25.
        Assert.Equal(10.5!, afClose(3))
        Assert.Equal(20.25!, afClose(4))
        Assert.Equal(#1/10/2015#, adDate(5))
    End Sub

    <Fact>
    Public Sub LoadKeepsTheLastBarsUpToTheMarketDate()
        Dim oStore As New CLoadSaveCSV(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N")))
        Dim adDate() As Date = Nothing, afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing, dLastUpdated As Date

        SaveBars(oStore, False, #1/5/2015#, 5, 10.5!)

        ' A count of 2 with a market date of 1/8 drops 1/9 and keeps the last two bars up to 1/8.
        Assert.Equal(2, oStore.LoadData("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, "", enuProfileMode.enuEOD, 2, #1/8/2015#, _
                                        enuPeriodicity.enuPeriodDaily, 1, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated))
        Assert.Equal(#1/7/2015#, adDate(0))
        Assert.Equal(#1/8/2015#, adDate(1))
    End Sub

    ''' <summary>
    ''' File > Import Data: a CSV file of 5-minute bars (its header and a note line are skipped)
    ''' goes into the store as the symbol's 5-minute bars.
    ''' </summary>
    <Fact>
    Public Sub ImportDataTakesTheFileIntoTheStoreAtItsCompression()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".csv")
        Dim nLoaded As Integer
        Dim adDate() As Date = Nothing, afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing, dLastUpdated As Date

        ' Of the five lines, only the three dated ones are bars, 5 minutes apart.
        File.WriteAllLines(sFile, New String() {"Date,Open,High,Low,Close,Volume", "2024-03-04 09:30:00,10,11,9.5,10.5,1000", "exported by hand", "2024-03-04 09:35:00,10.5,11.5,10,11,1200", "2024-03-04 09:40:00,11,12,10.8,11.75,900"})
        CoreTests.RunThroughCore(
            Sub(oCore)
                Assert.Equal(3, oCore.ImportDataFile(sFile, "IMPT", "US", "NYSE"))
                ' Loaded inside the core's run, through the store in goGlobals that the core's
                ' import wrote to, as 5-minute real-time bars.
                nLoaded = VTUtility70.goGlobals.goLoadSave.LoadData("IMPT", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, "", enuProfileMode.enuRT, 0, Nothing, enuPeriodicity.enuPeriodMinutes, 5, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated)
            End Sub)

        Assert.Equal(3, nLoaded)
        Assert.Equal(11.75!, afClose(2))
        Assert.Equal(#3/4/2024 9:40:00 AM#, adDate(2))
    End Sub

    ''' <summary>
    ''' Saves nCount daily MSFT bars from dFirst on, each closing at fClose.
    ''' </summary>
    Private Shared Function SaveBars(ByVal oStore As CLoadSaveCSV, ByVal bAppend As Boolean, ByVal dFirst As Date, ByVal nCount As Integer, ByVal fClose As Single) As Integer
        ' VB arrays take the upper bound, so nCount - 1 gives nCount elements.
        Dim adDate(nCount - 1) As Date, afPrice(nCount - 1) As Single, afVolume(nCount - 1) As Single, afOpenInt(nCount - 1) As Single

        For nIndex As Integer = 0 To nCount - 1
            adDate(nIndex) = dFirst.AddDays(nIndex)
            ' One price serves as open, high, low and close; open interest stays 0.
            afPrice(nIndex) = fClose
            afVolume(nIndex) = 1000
        Next nIndex
        ' bAppend False writes the bars anew and True appends them; the tests expect the count
        ' returned to be 5 and then 6.
        Return oStore.SaveData("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock, "Microsoft", "", enuProfileMode.enuEOD, enuPeriodicity.enuPeriodDaily, 1, _
                               bAppend, nCount, adDate, afPrice, afPrice, afPrice, afPrice, afVolume, afOpenInt, 0)
    End Function
End Class
