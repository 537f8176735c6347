Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The indicator library's tests of the Test menu.
''' </summary>
Partial Public Class CCoreLib

    ''' <summary>
    ''' Bars of the daily test data set for this test. The full measurement run asks for as many
    ''' bars, so changing this value changes both tests.
    ''' </summary>
    Private Const TEST_INDICATOR_BARS As Integer = 300
    ''' <summary>
    ''' The period given to period parameters whose names mark neither a short nor a long one.
    ''' TestPeriod picks 7 or 21 for those, and plug-ins always get this one.
    ''' </summary>
    Private Const TEST_PERIOD As Integer = 14
    Private Const TEST_PERIOD_SHORT As Integer = 7
    Private Const TEST_PERIOD_LONG As Integer = 21
    ''' <summary>
    ''' Each ProgID is made through CreateObject and counts as one run. A failure is reported under
    ''' the ProgID.
    ''' </summary>
    Private Shared ReadOnly masPricePlugins() As String = {"VTIndi70.CWILLR", "VTIndi70.CZeroLagExpMovAvg"}

    ''' <summary>
    ''' Test > Indicators: runs every routine of the indicator library and the indicator plug-ins
    ''' over a daily test data set, and reports each that fails or gives no data.
    ''' </summary>
    Public Sub mnuTestIndicatorsClick() Implements IVTMDIMain.mnuTestIndicatorsClick
        ' Filled by FilterNativeException in the When filter. The filter runs before the stack
        ' unwinds, so the exception pointers it reads still belong to the exception. Only
        ' exceptions the filter accepts are caught.
        Dim sNativeInfo As String = String.Empty
        Try
            ' Passes no trade period. The report below quotes oDP.NumRec, the bar count the data
            ' set actually holds.
            Dim oDP As VTVotingEngine70.CDP = TestDataSet(enuPeriodicity.enuPeriodDaily, 1, Nothing, TEST_INDICATOR_BARS)
            ' One library instance serves every routine and every plug-in.
            Dim oLib As New VTIndi70.CIndicatorLib
            Dim colFailed As New Generic.List(Of String)
            Dim nRun As Integer

            ' GetMethods on the interface type lists the interface's methods, and each one is
            ' invoked on the CIndicatorLib instance that implements them.
            For Each oRoutine As MethodInfo In GetType(INSIndicatorLib).GetMethods()
                ' Routines and plug-ins share the count: an interface listing 120 methods gives
                ' 122 runs.
                nRun += 1
                ' Failures are listed by method name, so overloads that fail appear under one name
                ' more than once.
                If Not RunIndicatorRoutine(oLib, oRoutine, oDP) Then colFailed.Add(oRoutine.Name)
            Next
            For Each sProgID As String In masPricePlugins
                nRun += 1
                If Not RunIndicatorPlugin(sProgID, oDP, oLib) Then colFailed.Add(sProgID)
            Next

            ' The names of the failures are appended on a new line only when there are any.
            ReportTest(TL("Indicators"), TL("%1 indicators over %2 bars, %3 failed or gave no data", nRun, oDP.NumRec, colFailed.Count) & If(colFailed.Count = 0, String.Empty, vbCrLf & String.Join(", ", colFailed.ToArray)))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The managed stack trace and the native information are joined into one text for the
            ' log.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Calls one routine with the data set's prices for its price arrays, the whole data set as
    ''' its range, and a period for its other numbers; True when it succeeds and fills an output.
    ''' </summary>
    Private Function RunIndicatorRoutine(ByVal oLib As INSIndicatorLib, ByVal oRoutine As MethodInfo, ByVal oDP As VTVotingEngine70.CDP) As Boolean
        Dim aoParams() As ParameterInfo = oRoutine.GetParameters()
        ' One slot per parameter. Invoke writes the values of ByRef parameters back into this
        ' array, which is how the outputs are read after the call.
        Dim aoArgs(aoParams.Length - 1) As Object
        ' Indexes of Single arrays whose names match no input; their contents after the call are
        ' the routine's output.
        Dim colOutputs As New Generic.List(Of Integer)
        Dim oResult As Object

        For j As Integer = 0 To aoParams.Length - 1
            Dim sName As String = aoParams(j).Name
            ' A ByRef parameter's type is the reference type (Single()&), so its element type is
            ' taken for the tests below.
            Dim oType As Type = If(aoParams(j).ParameterType.IsByRef, aoParams(j).ParameterType.GetElementType, aoParams(j).ParameterType)

            ' Order matters. Array types are decided by type alone; after them, the range names
            ' come before the numeric branches, so an Integer lStartRec gets 0 rather than a
            ' period.
            If oType Is GetType(Single()) Then
                aoArgs(j) = TestPriceArray(sName, oDP)
                If aoArgs(j) Is Nothing Then
                    ' A zero-filled array of the data set's length. It passes the check below only
                    ' if the routine writes a finite non-zero value into it.
                    aoArgs(j) = New Single(oDP.NumRec - 1) {}
                    colOutputs.Add(j)
                End If
            ElseIf oType Is GetType(Date()) Then
                aoArgs(j) = oDP.ArrDate
            ElseIf oType Is GetType(Integer()) Then
                aoArgs(j) = TestIntegerArray(sName, oDP.NumRec)
            ElseIf sName = "lStartRec" Then
                aoArgs(j) = 0
            ElseIf sName = "lNumRec" OrElse sName = "nNumRec" Then
                aoArgs(j) = oDP.NumRec
            ElseIf sName = "lEndRec" Then
                aoArgs(j) = oDP.NumRec - 1
            ElseIf oType Is GetType(Boolean) Then
                ' Every Boolean flag is True.
                aoArgs(j) = True
            ElseIf oType.IsEnum OrElse sName.StartsWith("lType") OrElse sName.StartsWith("lOff") Then
                ' Activator.CreateInstance on a value type gives its default, 0. So an enum gets
                ' its value 0, and an lType or lOff Integer gets 0.
                aoArgs(j) = Activator.CreateInstance(oType)
            ElseIf oType Is GetType(Integer) OrElse oType Is GetType(Short) Then
                ' The period is converted to the parameter's own type, Integer or Short.
                aoArgs(j) = Convert.ChangeType(TestPeriod(sName), oType)
            Else
                ' Any other number is converted to the parameter's type: fSARStep of type Single
                ' gets 0.02, and an unlisted name gets 1.
                aoArgs(j) = Convert.ChangeType(TestNumber(sName), oType)
            End If
        Next j

        Try
            ' Exceptions thrown inside the routine arrive wrapped in TargetInvocationException.
            ' Others, such as an argument Invoke cannot pass, are not caught here and reach the
            ' menu handler's filter.
            oResult = oRoutine.Invoke(oLib, aoArgs)
        Catch ex As TargetInvocationException
            modOTError.Log("Test Indicators: {0}: {1}", oRoutine.Name, ex.InnerException.Message)
            Return False
        End Try

        ' A routine that returns False fails without its outputs being looked at.
        If TypeOf oResult Is Boolean AndAlso Not CBool(oResult) Then Return False
        Dim colData As New Generic.List(Of Single())
        ' Read after the call, since Invoke has put the ByRef results into aoArgs by then.
        For Each j As Integer In colOutputs
            colData.Add(CType(aoArgs(j), Single()))
        Next
        ' A returned Single array is checked together with the outputs.
        If TypeOf oResult Is Single() Then
            colData.Add(CType(oResult, Single()))
        ElseIf colData.Count = 0 Then
            ' A scalar result with no output arrays passes unless it is NaN. A Double 12.5 passes;
            ' a Sub, whose result is Nothing, gives CSng 0 and passes too.
            Return Not Single.IsNaN(CSng(oResult))
        End If
        ' Passes on the first finite non-zero value in any output. Outputs that are all 0, NaN or
        ' infinite fail.
        For Each afData As Single() In colData
            For Each fValue As Single In afData
                If fValue <> 0 AndAlso Not Single.IsNaN(fValue) AndAlso Not Single.IsInfinity(fValue) Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' The data set's array that a price parameter names (a copy); the data of the math routines
    ''' scaled down to about 1; Nothing for an output.
    ''' </summary>
    Private Shared Function TestPriceArray(ByVal sName As String, ByVal oDP As VTVotingEngine70.CDP) As Single()
        ' Names are matched without regard to case here, unlike the Integer-array and number names
        ' below.
        Select Case sName.ToLowerInvariant
            Case "afopen" : Return oDP.ArrOpen
            ' The reference series gets the highs and the target series the closes, so a routine
            ' comparing two series gets two that differ.
            Case "afhigh", "afreferenceclose" : Return oDP.ArrHigh
            Case "aflow" : Return oDP.ArrLow
            Case "afvolume", "afvol" : Return oDP.ArrVolume
            Case "afclose", "aftargetclose", "afprice" : Return oDP.ArrClose
            ' The math routines' data is divided by 100: a close of 123.4 becomes 1.234.
            Case "afdata", "afdata1", "afvalues", "afvalues1" : Return TestScaled(oDP.ArrClose)
            Case "afdata2", "afvalues2" : Return TestScaled(oDP.ArrHigh)
        End Select
        ' Nothing tells RunIndicatorRoutine to allocate the array itself and treat it as an
        ' output.
        Return Nothing
    End Function

    Private Shared Function TestScaled(ByVal afData() As Single) As Single()
        ' A new array of the same length, so the data set's array is not written. An empty input
        ' gives an empty result.
        Dim afScaled(afData.Length - 1) As Single
        For j As Integer = 0 To afData.Length - 1
            afScaled(j) = afData(j) / 100
        Next j
        Return afScaled
    End Function

    ''' <summary>
    ''' Marks for the peak and valley inputs: a peak every 20 bars from bar 5, a valley every 20
    ''' bars from bar 15; other Integer arrays count the bars.
    ''' </summary>
    Private Shared Function TestIntegerArray(ByVal sName As String, ByVal nNumRec As Integer) As Integer()
        Dim anData(nNumRec - 1) As Integer
        For j As Integer = 0 To nNumRec - 1
            Select Case sName
                ' With 300 bars, peaks fall on bars 5, 25, …, 285 and valleys on 15, 35, …, 295,
                ' ten bars apart.
                Case "anPeaks" : anData(j) = If(j Mod 20 = 5, 1, 0)
                Case "anValleys" : anData(j) = If(j Mod 20 = 15, 1, 0)
                ' Any other Integer array holds the bar index, 0 to NumRec - 1.
                Case Else : anData(j) = j
            End Select
        Next j
        Return anData
    End Function

    Private Shared Function TestPeriod(ByVal sName As String) As Integer
        ' The short test comes first, so a name matching both sets, such as nFastLong, gets 7.
        ' nPeriod1 gets 7, nPeriod2 gets 21 and nPeriod gets 14. Matching is case-sensitive.
        If sName.Contains("Short") OrElse sName.Contains("Fast") OrElse sName.Contains("Minor") OrElse sName.EndsWith("1") Then Return TEST_PERIOD_SHORT
        If sName.Contains("Long") OrElse sName.Contains("Slow") OrElse sName.Contains("Major") OrElse sName.EndsWith("2") Then Return TEST_PERIOD_LONG
        Return TEST_PERIOD
    End Function

    Private Shared Function TestNumber(ByVal sName As String) As Double
        ' Names are matched case-sensitively; fValue gets 0 and any unlisted name gets 1.
        Select Case sName
            Case "fSARStep" : Return 0.02
            Case "fSARMax" : Return 0.2
            Case "fDeviations" : Return 2
            Case "fValue" : Return 0
            Case Else : Return 1
        End Select
    End Function

    ''' <summary>
    ''' Makes a plug-in from its ProgID and asks it for its data on the data set.
    ''' </summary>
    Private Function RunIndicatorPlugin(ByVal sProgID As String, ByVal oDP As VTVotingEngine70.CDP, ByVal oLib As CIndicatorLibBase) As Boolean
        ' Filled by GetEntryFilterData through its ByRef parameters.
        Dim afLong() As Single = Nothing
        Dim afShort() As Single = Nothing
        Dim bSeperateArrays As Boolean
        ' A ProgID that CreateObject cannot make, or an object that is not a CIndicatorBase,
        ' throws here. This is outside any Try in this method, so it ends the whole test in the
        ' menu handler's filter.
        Dim oPlugin As CIndicatorBase = CType(CreateObject(sProgID), CIndicatorBase)

        ' A plug-in takes its parameters from its host: here one period.
        oPlugin.NumParameters = 1
        oPlugin.ParameterValue(0) = TEST_PERIOD
        ' Fails when the call returns False or leaves the long array Nothing. The short array and
        ' bSeperateArrays are not checked.
        If Not oPlugin.GetEntryFilterData(oDP, oLib, afLong, afShort, bSeperateArrays) OrElse afLong Is Nothing Then Return False
        ' Unlike the routine check, infinite values count as data here.
        For Each fValue As Single In afLong
            If fValue <> 0 AndAlso Not Single.IsNaN(fValue) Then Return True
        Next
        Return False
    End Function

    Public Sub mnuTestErrorHandlingIndicatorSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingIndicatorSolvedClick
        ' Not inside a Try, so whatever TestErrorHandling lets escape goes to this handler's
        ' caller.
        Call New VTIndi70.CIndicatorLib().TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingIndicatorUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingIndicatorUnsolvedClick
        ' Same call with False, and likewise outside any Try.
        Call New VTIndi70.CIndicatorLib().TestErrorHandling(False)
    End Sub

End Class
