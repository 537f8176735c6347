Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The Test menu's runs: Smoke and Full Test run the Test items that check a job, All Short Run
''' and All Full Run also the Error Handling items. The short runs take Test > Measurements in its
''' short run, the full runs in its full run; the other items have one form. The Locale items
''' (which set the culture the runs work under) and the User Interface items (driven by the testing
''' timer) are not run.
''' </summary>
Partial Public Class CCoreLib

    ''' <summary>
    ''' Test > Smoke: the smoke test.
    ''' </summary>
    Public Sub mnuTestSmokeClick() Implements IVTMDIMain.mnuTestSmokeClick
        Call RunSmokeTest(String.Empty, 0)
    End Sub

    ''' <summary>
    ''' Test > Full Test: the full test.
    ''' </summary>
    Public Sub mnuTestFullTestClick() Implements IVTMDIMain.mnuTestFullTestClick
        Call RunFullTest(String.Empty, 0, String.Empty)
    End Sub

    ''' <summary>
    ''' Test > All Short Run: the smoke test's items and the Error Handling items.
    ''' </summary>
    Public Sub mnuTestAllShortRunClick() Implements IVTMDIMain.mnuTestAllShortRunClick
        Call RunTestItems(TL("All Short Run"), False, True, String.Empty, 0)
    End Sub

    ''' <summary>
    ''' Test > All Full Run: the full test's items and the Error Handling items.
    ''' </summary>
    Public Sub mnuTestAllFullRunClick() Implements IVTMDIMain.mnuTestAllFullRunClick
        Call RunTestItems(TL("All Full Run"), True, True, String.Empty, 0)
    End Sub

    ''' <summary>
    ''' Runs the Test items that check a job in their short form; sDiagnosticMsg gets a line for
    ''' each that failed, fTotalRunTime the seconds taken. True when none failed.
    ''' </summary>
    Public Function RunSmokeTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean Implements IVTMDIMain.RunSmokeTest
        Return RunTestItems(TL("Smoke"), False, False, sDiagnosticMsg, fTotalRunTime)
    End Function

    ''' <summary>
    ''' As RunSmokeTest, with the items in their full form. No file names the people behind the
    ''' items, so sCulpritsEmails stays empty.
    ''' </summary>
    Public Function RunFullTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single, ByRef sCulpritsEmails As String) As Boolean Implements IVTMDIMain.RunFullTest
        sCulpritsEmails = String.Empty
        Return RunTestItems(TL("Full Test"), True, False, sDiagnosticMsg, fTotalRunTime)
    End Function

    ''' <summary>
    ''' Runs the Test items one after another while the program tests itself (no messages): those
    ''' that check a job, each failing when it raises or logs an error, and with bErrorHandling the
    ''' Error Handling items, each failing when it logs no error. Reports the failures and the
    ''' total run time under sRun.
    ''' </summary>
    Private Function RunTestItems(ByVal sRun As String, ByVal bFullRun As Boolean, ByVal bErrorHandling As Boolean, ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTesting As New CTesting
            Dim aoItems() As Action = {AddressOf mnuTestAlertsClick, AddressOf mnuTestChartBookClick, AddressOf mnuTestChartingClick, AddressOf mnuTestDataFeedsClick, _
                                       AddressOf mnuTestEditListClick, AddressOf mnuTestExchangeInfoClick, AddressOf mnuTestFileMenusClick, AddressOf mnuTestGraphicalObjectsClick, _
                                       AddressOf mnuTestIndicatorsClick, AddressOf mnuTestLinksClick, _
                                       If(bFullRun, New Action(AddressOf mnuTestMeasurementsAllFullRunClick), New Action(AddressOf mnuTestMeasurementsAllShortRunClick)), _
                                       AddressOf mnuTestPageUpDownClick, AddressOf mnuTestProfilesClick, AddressOf mnuTestSizingClick, AddressOf mnuTestTBOsClick, AddressOf mnuTestTransformsClick}
            Dim aoErrorItems() As Action = {AddressOf mnuTestErrorHandlingSolvedClick, AddressOf mnuTestErrorHandlingUnsolvedClick, _
                                            AddressOf mnuTestErrorHandlingExchangeMgrSolvedClick, AddressOf mnuTestErrorHandlingExchangeMgrUnSolvedClick, _
                                            AddressOf mnuTestErrorHandlingGraphsSolvedClick, AddressOf mnuTestErrorHandlingGraphsUnsolvedClick, _
                                            AddressOf mnuTestErrorHandlingIndicatorSolvedClick, AddressOf mnuTestErrorHandlingIndicatorUnsolvedClick, _
                                            AddressOf mnuTestErrorHandlingMeasureSolvedClick, AddressOf mnuTestErrorHandlingMeasureUnsolvedClick, _
                                            AddressOf mnuTestErrorHandlingLoadSaveSolvedClick, AddressOf mnuTestErrorHandlingLoadSaveUnsolvedClick, _
                                            AddressOf mnuTestErrorHandlingControlsSolvedClick, AddressOf mnuTestErrorHandlingControlsUnsolvedClick, _
                                            AddressOf mnuTestErrorHandlingReportingEngineSolvedClick, AddressOf mnuTestErrorHandlingReportingEngineUnsolvedClick}
            Dim bAutoTesting As Boolean = gbAutoTesting
            Dim oWatch As Stopwatch = Stopwatch.StartNew
            Dim nItems, nFailed As Integer

            For Each oItem As Action In aoItems
                oTesting.AddTest(oItem, False)
            Next
            nItems = aoItems.Length
            If bErrorHandling Then
                For Each oItem As Action In aoErrorItems
                    oTesting.AddTest(oItem, True)
                Next
                nItems += aoErrorItems.Length
            End If

            gbAutoTesting = True
            Try
                RunTestItems = oTesting.RunTests(sDiagnosticMsg, nFailed)
            Finally
                gbAutoTesting = bAutoTesting
            End Try
            fTotalRunTime = CSng(oWatch.Elapsed.TotalSeconds)

            ReportTest(sRun, TL("%1 items run, %2 failed, total run time %3 s", nItems, nFailed, fTotalRunTime.ToString("0.0")) & If(nFailed = 0, String.Empty, vbCrLf & sDiagnosticMsg))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Function

End Class
