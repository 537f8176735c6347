' Flags zero-line reversals of a MACD histogram built from closing prices, using periods 30, 55
' and 12. Each histogram bar is rescaled to parts per thousand of its close. A bar keeps its value
' only if the histogram crossed zero within two bars and the last four values moved steadily
' toward the new sign; every other bar scores 0. Transform scores one record, TransformAll fills a
' whole array, and the instance Plot draws the same series through the shared Plot overload. The
' bulk paths also divide by a factor chosen from periodicity and compression, and each entry point
' logs exceptions through FilterNativeException and LogError.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports VTBase70

<ComClass("9D978F2D-AC9C-4344-9F16-71B463FBA7C9", "3EE1FBF2-09F2-4AD5-BE5B-E8CCD16999F1")> Public Class CMeasureReversalLT
	Inherits CMeasurementBase
	
	
	''' <summary>
	''' These are passed to indMACDHistogram in its fast, slow and delay argument positions. FAST is
	''' also the 30 case label in GetFullScale, so changing it moves that case too.
	''' </summary>
	Private Const SLOW As Integer = 55
	Private Const FAST As Integer = 30
	Private Const DELAY As Integer = 12
	Private Const BARS As Integer = 2
	
	
	Public Overrides ReadOnly Property DisplayName() As String
		Get
			Dim sNativeException As String = String.Empty
			Try
				DisplayName = TL("Reversal (L)")
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
			End Try
		End Get
	End Property
	
	''' <summary>
	''' Every parameter index reads as 0, and writes are discarded.
	''' </summary>
	Public Overrides Property Parameter(ByVal nParameter As Short) As Single
		Get
			Dim sNativeException As String = String.Empty
			Try
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
			End Try
		End Get
		Set(ByVal Value As Single)
		End Set
	End Property
	
	''' <summary>
	''' Both thresholds are 0, so any nonzero score lies beyond one of them.
	''' </summary>
	Public Overrides ReadOnly Property PositiveThreshold() As Single
		Get
			Dim sNativeException As String = String.Empty
			Try
				PositiveThreshold = 0
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
			End Try
		End Get
	End Property
	
	Public Overrides ReadOnly Property NegativeThreshold() As Single
		Get
			Dim sNativeException As String = String.Empty
			Try
				NegativeThreshold = 0
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
			End Try
		End Get
	End Property
	
	''' <summary>
	''' On an exception the result stays False; fValue is still 0 because CalculateReversal clears
	''' it first.
	''' </summary>
	Public Overrides Function Transform(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
		Dim sNativeException As String = String.Empty
		Dim fFullScale As Single
		Try
			fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)
			Transform = CalculateReversal(SLOW, FAST, DELAY, BARS, fFullScale, oDP, oIndicators, lRec, bCalculateMaxValue, dLastTick, fValue, fGhostValue)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
		End Try
	End Function
	
	Public Overrides Function TransformAll(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afValues() As Single) As Boolean
		Dim sNativeException As String = String.Empty
		Dim fFullScale As Single
		Try
			fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)
			TransformAll = CalculateTransformAll(SLOW, FAST, DELAY, BARS, fFullScale, oDP, oIndicators, afValues)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
		End Try
	End Function
	
	''' <summary>
	''' Scores record lRec only, and needs lRec of at least 3 because it reads afHistogram(lRec -
	''' 3). It returns False only when indMACDHistogram fails. Having no reversal still returns
	''' True, with fValue 0, and fGhostValue is always 0.
	''' </summary>
	Friend Shared Function CalculateReversal(ByVal nSLOW As Integer, ByVal nFAST As Integer, ByVal nDELAY As Integer, ByVal nBARS As Integer, ByVal fFullScale As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
		Dim afClose() As Single
		Dim afHistogram() As Single
		Dim i As Integer
		
		fValue = 0
		fGhostValue = 0
		afClose = oDP.ArrClose()
		
		If Not oIndicators.indMACDHistogram(0, lRec + 1, afClose, nFAST, nSLOW, nDELAY, afHistogram) Then
			Return False
		End If
		
		' Only the four bars read below (lRec - 3 to lRec) are rescaled, and there is no
		' full-scale division here. A raw 0.2 at close 50 becomes 1000 * 0.2 / 50 = 4. Zero closes
		' keep their raw value.
		For i = lRec - 2 - 1 To lRec
			If afClose(i) <> 0 Then afHistogram(i) = 1000 * afHistogram(i) / afClose(i)
		Next
		
		' A bullish crossover requires the histogram to be non-decreasing over lRec - 3 to lRec.
		' For example, -1, -0.5, 0.3, 0.8 scores 0.8, but -1, -0.5, 0.9, 0.8 fails at the last
		' step.
		If afHistogram(lRec) > 0 And afHistogram(lRec - 2) <= 0 Then
			For i = lRec - 2 To lRec
				' This exits early, leaving fValue at 0 for a crossover that was not steady.
				If afHistogram(i - 1) > afHistogram(i) Then Return True
			Next
			fValue = afHistogram(lRec)
		End If
		
		' This is the bearish mirror. It cannot overlap the bullish branch because
		' afHistogram(lRec) cannot be both above and below 0.
		If afHistogram(lRec) < 0 And afHistogram(lRec - 2) >= 0 Then
			For i = lRec - 2 To lRec
				If afHistogram(i - 1) < afHistogram(i) Then Return True
			Next
			fValue = afHistogram(lRec)
		End If
		
		Return True
	End Function
	
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
		Dim sNativeException As String = String.Empty
		Dim fFullScale As Single
		Try
			fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)
			Plot(SLOW, FAST, DELAY, BARS, fFullScale, ColorTranslator.ToWin32(LineColor), LineStyle, LineWidth, oDP, oIndicators, oPlot)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
		End Try
	End Sub
	
	''' <summary>
	''' This uses the same rule as CalculateReversal, applied to every record, and additionally
	''' divides by fFullScale. On an exception the result stays False and afValues may be left
	''' unresized.
	''' </summary>
	Public Shared Function CalculateTransformAll(ByVal nSLOW As Integer, ByVal nFAST As Integer, ByVal nDELAY As Integer, ByVal nBARS As Integer, ByVal fFullScale As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afValues() As Single) As Boolean
		Dim sNativeException As String = String.Empty
		Dim afHistogram() As Single
		Dim i As Integer
		Dim j As Integer
		Try
			Dim afClose() As Single
			afClose = oDP.ArrClose()
			
			If Not oIndicators.indMACDHistogram(0, oDP.NumRec, afClose, nFAST, nSLOW, nDELAY, afHistogram) Then
				CalculateTransformAll = False
				Exit Function
			End If
			
			For j = 0 To oDP.NumRec - 1
				' With fFullScale 2, a raw 0.2 at close 50 gives 1000 * 0.2 / 50 / 2 = 2.
				If afClose(j) <> 0 Then afHistogram(j) = 1000 * afHistogram(j) / afClose(j) / fFullScale
			Next
			
			' ReDim yields zeros, so records 0 to 2 stay 0. The loop starts at 3 because each test
			' reads back to i - 3.
			ReDim afValues(oDP.NumRec - 1)
			
			For i = 3 To oDP.NumRec - 1
				afValues(i) = afHistogram(i)
				If afHistogram(i) > 0 And afHistogram(i - 2) <= 0 Then
					For j = i - 2 To i
						' One rising step anywhere in the three comparisons zeroes the bar. Later
						' steps cannot restore it.
						If afHistogram(j - 1) > afHistogram(j) Then afValues(i) = 0
					Next
				ElseIf afHistogram(i) < 0 And afHistogram(i - 2) >= 0 Then
					For j = i - 2 To i
						If afHistogram(j - 1) < afHistogram(j) Then afValues(i) = 0
					Next
				Else
					' Bars without a zero crossing between i - 2 and i always score 0.
					afValues(i) = 0
				End If
			Next
			
			CalculateTransformAll = True
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
		End Try
	End Function
	
	''' <summary>
	''' This repeats the CalculateTransformAll scoring into a local array and draws it. If
	''' indMACDHistogram fails, it exits silently and nothing is plotted.
	''' </summary>
	Public Overloads Shared Sub Plot(ByVal nSLOW As Integer, ByVal nFAST As Integer, ByVal nDELAY As Integer, ByVal nBARS_BACK As Integer, ByVal fFullScale As Single, ByVal nLineColor As Integer, ByVal nLineStyle As enuLineStyle, ByVal nLineWidth As Short, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
		Dim sNativeException As String = String.Empty
		Dim afHistogram() As Single
		Dim i As Integer
		Dim j As Integer
		Try
			Dim afClose() As Single
			' The array holds one slot per record, and records 0 to 2 remain 0 as in TransformAll.
			Dim afPlot(oDP.NumRec - 1) As Single
			afClose = oDP.ArrClose()
			
			If Not oIndicators.indMACDHistogram(0, oDP.NumRec, afClose, nFAST, nSLOW, nDELAY, afHistogram) Then
				Exit Sub
			End If
			
			For j = 0 To oDP.NumRec - 1
				If afClose(j) <> 0 Then afHistogram(j) = 1000 * afHistogram(j) / afClose(j) / fFullScale
			Next
			
			For i = 3 To oDP.NumRec - 1
				afPlot(i) = afHistogram(i)
				If afHistogram(i) > 0 And afHistogram(i - 2) <= 0 Then
					For j = i - 2 To i
						If afHistogram(j - 1) > afHistogram(j) Then afPlot(i) = 0
					Next
				ElseIf afHistogram(i) < 0 And afHistogram(i - 2) >= 0 Then
					For j = i - 2 To i
						If afHistogram(j - 1) < afHistogram(j) Then afPlot(i) = 0
					Next
				Else
					afPlot(i) = 0
				End If
			Next
			
			' The same scored series is passed for every data argument of both plot calls, and it
			' is drawn across records 0 to NumRec - 1.
			oPlot.PlotFullScaleAuto(afPlot, afPlot)
			oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afPlot, nLineColor, nLineStyle, nLineWidth, afPlot, afPlot)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
		End Try
	End Sub
	
	''' <summary>
	''' Picks a divisor for the normalized histogram. Yearly, monthly and unlisted periodicities use
	''' 1. Minute bars use 0.5, 0.75, 1, 2 or 3 for compressions 1, 5, 15, 30 and 60, and 2 for any
	''' other compression. For example, compression 60 divides a normalized value of 6 down to 2.
	''' </summary>
	Private Function GetFullScale(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Single
		Select Case nPeriodicity
			Case enuPeriodicity.enuPeriodYearly
				GetFullScale = 1
			Case enuPeriodicity.enuPeriodMonthly
				GetFullScale = 1
			Case enuPeriodicity.enuPeriodMinutes
				Select Case nCompression
					Case 1 ' Seconds = 1
						GetFullScale = 0.5
					Case 5 ' Seconds = 5
						GetFullScale = 0.75
					Case 15 ' Seconds = 15
						GetFullScale = 1
					' FAST is 30, so this case matches compression 30.
					Case FAST ' Seconds = 30
						GetFullScale = 2
					Case 60 ' Seconds = 60, 1min
						GetFullScale = 3
					Case Else
						GetFullScale = 2
				End Select
			Case Else
				GetFullScale = 1
		End Select
	End Function
End Class
