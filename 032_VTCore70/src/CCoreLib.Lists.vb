Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's symbol lists: the list manager of the data layer (FenreTec.goSymbolListManager),
''' whose lists database is in the Data folder; Test > Edit list.
''' </summary>
Partial Public Class CCoreLib

    ''' <summary>
    ''' The last daily volume Test > Edit list asks of its symbols; the test data set's volumes
    ''' are 1000 and above.
    ''' </summary>
    Private Const EDIT_LIST_MIN_VOLUME As String = "1000"

    ''' <summary>
    ''' Makes the symbol-list manager, whose lists database is in the Data folder.
    ''' </summary>
    Private Sub InitializeLists()
        FenreTec.goSymbolListManager = New FenreTec.CSymbolListManager(Path.Combine(msAppPath, "Data"))
    End Sub

    ''' <summary>
    ''' Test > Edit list: makes a static list holding the test symbol (whose daily bars are written
    ''' to the store first when missing) and a list of the symbols of that list whose last daily
    ''' volume is at least EDIT_LIST_MIN_VOLUME, a fundamental rule; evaluates it on the symbols
    ''' database and reports the count.
    ''' </summary>
    Public Sub mnuTestEditListClick() Implements IVTMDIMain.mnuTestEditListClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sErrors As String = String.Empty
            Dim oRule As New FenreTec.CCriteriaRule

            WriteTestData(enuPeriodicity.enuPeriodDaily, 1)

            Dim oStatic As FenreTec.CSymbolList = FenreTec.goSymbolListManager.AddList(New FenreTec.CSymbolList(TL("Edit list symbols")), FenreTec.enuListType.enuStaticSymbolList)
            oStatic.AddStaticSymbol(TEST_SYMBOL)
            FenreTec.goSymbolListManager.SaveStaticSymbols(oStatic)

            Dim oList As FenreTec.CSymbolList = FenreTec.goSymbolListManager.AddList(New FenreTec.CSymbolList(TL("Edit list")), FenreTec.enuListType.enuCustomList)
            oList.AddStartList(oStatic)
            oRule.CriteriaRuleType = FenreTec.enuCriteriaRuleType.enuFundamentalRangeLowerOnly
            oRule.FieldShortName = "LastVolume"
            oRule.LowerValue = EDIT_LIST_MIN_VOLUME
            If FenreTec.goFundamentalScans.ParseScript(oRule, sErrors) Then oList.CriteriaRules.Add(oRule)
            oList.Evaluate()

            ReportTest(TL("Edit list"), TL("%1 of the %2 symbols of %3 pass %4", oList.Count, oStatic.Count, oStatic.ListName, oRule.SQLText) & sErrors)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
