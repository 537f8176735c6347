' Declares a chart's record count, visible right edge and backtest date range, its data provider
' for the current or any periodicity and compression, auto-scale and template settings, and a
' right-click menu event sink.
Imports System.Runtime.InteropServices

<Guid("4E93F0AE-D065-4481-8790-8CD374F60425")> Public Interface INSChart
	Property NumRec() As Integer
	Property RightDate() As Date
	Property BTStartDate() As Date
	Property BTEndDate() As Date
	ReadOnly Property DP() As IOTDP
	Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
	Sub SetDirty(ByVal sReason As String)
	Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
	Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)
	Property AutoScale() As Boolean
	Property AutoScaleLockVisible() As Boolean
	Property Template() As Object
	ReadOnly Property ChartHandle() As Integer
End Interface
