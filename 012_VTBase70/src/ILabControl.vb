' Declares a step-by-step lab session that starts from a date and capital, can be continued,
' advances one bar at a given periodicity and compression, and ends.
Imports System.Runtime.InteropServices

<Guid("45A4CEB4-0036-4DF8-8FF3-9CAFB0772AE6")> Public Interface ILabControl
	Inherits IDisposable
	Sub StartLabSession(ByVal dStartDate As Date, ByVal dStartingCapital As Double)
	Sub ContinueLabSession()
	Sub EndLabSession()
	Sub AdvanceBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
	Sub ShowAccountInfo()
	Sub ShowPositionInfo()
	Sub ShowOrderInfo()
	Sub ShowNotifications()
	ReadOnly Property Client() As IBrokerClient
End Interface
