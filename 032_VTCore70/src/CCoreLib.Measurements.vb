Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The measurements' tests of the Test menu.
''' </summary>
Partial Public Class CCoreLib

    Private Const TEST_MEASUREMENT_BARS_SHORT As Integer = 150
    Private Const TEST_MEASUREMENT_LAST_BARS As Integer = 50

    ''' <summary>
    ''' Test > Measurements > All (short run): every measurement of the registry scores the last
    ''' bars of a short daily test data set one by one, with their ghosts.
    ''' </summary>
    Public Sub mnuTestMeasurementsAllShortRunClick() Implements IVTMDIMain.mnuTestMeasurementsAllShortRunClick
        Call RunMeasurementTests(TL("Measurements (short run)"), TestMeasurementProgIDs(), False)
    End Sub

    ''' <summary>
    ''' Test > Measurements > All (full run): every measurement of the registry scores all the bars
    ''' of the daily test data set at once.
    ''' </summary>
    Public Sub mnuTestMeasurementsAllFullRunClick() Implements IVTMDIMain.mnuTestMeasurementsAllFullRunClick
        Call RunMeasurementTests(TL("Measurements (full run)"), TestMeasurementProgIDs(), True)
    End Sub

    ''' <summary>
    ''' Test > Measurements > one measurement, named by its ProgID or its display name: both runs.
    ''' </summary>
    Public Sub mnuTestMeasurementSpecificClick(ByVal sMeasurement As String) Implements IVTMDIMain.mnuTestMeasurementSpecificClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim asProgID() As String = {sMeasurement}

            If modSDK.gcolAllMeasurements IsNot Nothing AndAlso modSDK.gcolAllMeasurements.ContainsKey(sMeasurement) Then
                asProgID(0) = modSDK.gcolAllMeasurements.Item(sMeasurement).GetType.FullName
            End If
            Call RunMeasurementTests(TL("Measurement %1 (short run)", sMeasurement), asProgID, False)
            Call RunMeasurementTests(TL("Measurement %1 (full run)", sMeasurement), asProgID, True)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' The ProgIDs of the registry's measurements, for the items of Test > Measurements.
    ''' </summary>
    Friend Function TestMeasurementProgIDs() As String()
        Dim colProgIDs As New Generic.List(Of String)

        If modSDK.gcolAllMeasurements IsNot Nothing Then
            For i As Integer = 0 To modSDK.gcolAllMeasurements.Count - 1
                colProgIDs.Add(modSDK.gcolAllMeasurements.GetByIndex(i).GetType.FullName)
            Next i
        End If
        Return colProgIDs.ToArray
    End Function

    ''' <summary>
    ''' Runs the measurements made from asProgIDs over the daily test data set, each with the test
    ''' period as its parameter 0, and reports each that fails or gives no data.
    ''' </summary>
    Private Sub RunMeasurementTests(ByVal sTest As String, ByVal asProgIDs() As String, ByVal bFullRun As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oTP As INSTradePeriodPC = TestTradePeriod(enuPeriodicity.enuPeriodDaily, 1)
            Dim oDP As VTVotingEngine70.CDP = TestDataSet(enuPeriodicity.enuPeriodDaily, 1, oTP, If(bFullRun, TEST_INDICATOR_BARS, TEST_MEASUREMENT_BARS_SHORT))
            Dim oLib As New VTIndi70.CIndicatorLib
            Dim colFailed As New Generic.List(Of String)

            For Each sProgID As String In asProgIDs
                If Not RunMeasurement(sProgID, oDP, oLib, bFullRun) Then colFailed.Add(sProgID)
            Next
            CType(goTradePeriodMgr, VTExchangeMgr70.CTradePeriodMgr).FreeReference(oTP, Nothing)

            ReportTest(sTest, TL("%1 measurements over %2 bars, %3 failed or gave no data", asProgIDs.Length, oDP.NumRec, colFailed.Count) & If(colFailed.Count = 0, String.Empty, vbCrLf & String.Join(", ", colFailed.ToArray)))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Makes a measurement from its ProgID; the full run has it score all the bars through
    ''' TransformAll, the short run the last bars one by one through Transform. True when every
    ''' call succeeds and some value is a number other than 0.
    ''' </summary>
    Private Function RunMeasurement(ByVal sProgID As String, ByVal oDP As VTVotingEngine70.CDP, ByVal oLib As CIndicatorLibBase, ByVal bFullRun As Boolean) As Boolean
        Dim oMeasurement As CMeasurementBase
        Dim afValues() As Single = Nothing
        Dim fValue, fGhostValue As Single

        Try
            oMeasurement = CType(CreateObject(sProgID), CMeasurementBase)
        Catch ex As Exception
            modOTError.Log("Test Measurements: {0}: {1}", sProgID, ex.Message)
            Return False
        End Try
        oMeasurement.Parameter(0) = TEST_PERIOD

        If bFullRun Then
            If Not oMeasurement.TransformAll(oDP, oLib, afValues) Then Return False
        Else
            ReDim afValues(TEST_MEASUREMENT_LAST_BARS - 1)
            For j As Integer = 0 To TEST_MEASUREMENT_LAST_BARS - 1
                If Not oMeasurement.Transform(oDP, oLib, oDP.NumRec - TEST_MEASUREMENT_LAST_BARS + j, True, oDP.Date(oDP.NumRec - 1), fValue, fGhostValue) Then Return False
                afValues(j) = fValue
            Next j
        End If
        For Each fValue In afValues
            If fValue <> 0 AndAlso Not Single.IsNaN(fValue) AndAlso Not Single.IsInfinity(fValue) Then Return True
        Next
        Return False
    End Function

    Public Sub mnuTestErrorHandlingMeasureSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingMeasureSolvedClick
        Call New VallaZa.CMeasureLib().TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingMeasureUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingMeasureUnsolvedClick
        Call New VallaZa.CMeasureLib().TestErrorHandling(False)
    End Sub

End Class
