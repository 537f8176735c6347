Option Strict Off
Option Explicit On
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' Medium-term variant with 12/26/9 periods. All computation is delegated to the shared routines in
''' CMeasureReversalLT, so only the constants and the scale table differ here.
''' </summary>
<ComClass("28AC1FFF-1676-4C88-9C5D-912DA558E380", "45D3E618-457D-4001-ABA2-C252804B4E25")> Public Class CMeasureReversalMT
	Inherits CMeasurementBase
	
	''' <summary>
	''' SLOW, FAST and DELAY go to all three shared routines as the first three arguments, so their
	''' order must match the routines' parameter order.
	''' </summary>
	Private Const SLOW As Integer = 26
	Private Const FAST As Integer = 12
	Private Const DELAY As Integer = 9
	''' <summary>
	''' BARS goes to every shared call as the fourth argument, right after DELAY.
	''' </summary>
	Private Const BARS As Integer = 2
	
	Public Overrides ReadOnly Property DisplayName() As String
		Get
			' The catch filter sees native exception details through sNativeException, and that
			' text is added to the logged stack trace; exceptions the filter rejects are not
			' caught here.
			Dim sNativeException As String = String.Empty
			Try
				' If a filtered exception is caught and logged, the property returns Nothing
				' instead of the translated name.
				DisplayName = TL("Reversal (M)")
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
			End Try
		End Get
	End Property
	
	''' <summary>
	''' Same as the long-term class: the getter returns 0 and assignments are ignored.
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
	''' Both thresholds are fixed at 0, whatever the chart periodicity.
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
	''' Transform looks up the scale on every call from the data provider's periodicity and
	''' compression. The same instance can therefore scale differently on charts with different time
	''' frames.
	''' </summary>
	Public Overrides Function Transform(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lRec As Integer, ByVal bCalculateMaxValue As Boolean, ByVal dLastTick As Date, ByRef fValue As Single, ByRef fGhostValue As Single) As Boolean
		Dim sNativeException As String = String.Empty
		Dim fFullScale As Single
		' If an exception is caught and logged, Transform returns False, and fValue and
		' fGhostValue keep whatever the shared routine had set before it failed.
		Try
			fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)
			' The per-bar result is unscaled, so it matches the long-term per-bar output for the
			' same periods.
			Transform = CMeasureReversalLT.CalculateReversal(SLOW, FAST, DELAY, BARS, fFullScale, oDP, oIndicators, lRec, bCalculateMaxValue, dLastTick, fValue, fGhostValue)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
		End Try
	End Function
	
	''' <summary>
	''' afValues is passed ByRef, so the shared routine fills this caller's array. If an exception
	''' is caught, TransformAll returns False.
	''' </summary>
	Public Overrides Function TransformAll(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afValues() As Single) As Boolean
		Dim sNativeException As String = String.Empty
		Dim fFullScale As Single
		Try
			fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)
			' Both whole-series and plot output are divided by this class's own scale table.
			TransformAll = CMeasureReversalLT.CalculateTransformAll(SLOW, FAST, DELAY, BARS, fFullScale, oDP, oIndicators, afValues)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
		End Try
	End Function
	
	''' <summary>
	''' Plot uses the same scale lookup as Transform and TransformAll, so the drawn line and the
	''' computed values use the same divisor for a given chart.
	''' </summary>
	Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase)
		Dim sNativeException As String = String.Empty
		Dim fFullScale As Single
		Try
			fFullScale = GetFullScale(oDP.Periodicity, oDP.Compression)
			' The shared plot routine takes the line colour as a Win32 colour value, so LineColor
			' is converted with ColorTranslator.ToWin32 before the call.
			CMeasureReversalLT.Plot(SLOW, FAST, DELAY, BARS, fFullScale, ColorTranslator.ToWin32(LineColor), LineStyle, LineWidth, oDP, oIndicators, oPlot)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)
		End Try
	End Sub
	
	''' <summary>
	''' Divisors run higher than in the long-term table. For example, a normalised 4 on a monthly
	''' chart becomes 0.4 here but stays 4 there. Every non-intraday period falls to 10.
	''' </summary>
	Private Function GetFullScale(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Single
		' Only the minutes periodicity looks at nCompression. For example, minutes with
		' compression 5 gives 0.75, minutes with compression 10 falls to the inner Case Else and
		' gives 4, and a daily chart reaches the outer Case Else and gives 10.
		Select Case nPeriodicity
			Case enuPeriodicity.enuPeriodYearly
				GetFullScale = 10
			Case enuPeriodicity.enuPeriodMonthly
				GetFullScale = 10
			Case enuPeriodicity.enuPeriodMinutes
				Select Case nCompression
					Case 1 ' Seconds = 1
						GetFullScale = 0.5
					Case 5 ' Seconds = 5
						GetFullScale = 0.75
					Case 15 ' Seconds = 15
						GetFullScale = 2
					Case 30 ' Seconds = 30
						GetFullScale = 4
					Case 60 ' Seconds = 60, 1min
						GetFullScale = 6
					' Any minute compression not listed above, such as 3 or 240, uses 4, the same
					' value as compression 30.
					Case Else
						GetFullScale = 4
				End Select
			' Every other periodicity, including daily and weekly, shares the yearly and monthly
			' value of 10.
			Case Else
				GetFullScale = 10
		End Select
	End Function
End Class
