' Declares control of a simulated trading session: start with a date, capital, quantity and
' auto-execution flag, make deposits, read account totals, show reports, and end.
Imports System.Runtime.InteropServices

<Guid("A16615F4-7426-486B-8C8A-53935BD52814")> Public Interface IGameControl
	Inherits IDisposable
	Sub StartGameSession(ByVal dGameDate As Date, ByVal dStartingCapital As Double, ByVal fQuantity As Single, ByVal bAutoTPExecution As Boolean)
	Sub EndGameSession()
	Sub MakeDeposit(ByVal dDeposit As Double)
	''' <summary>
	''' All five account totals come back through ByRef Double parameters in one call.
	''' </summary>
	Sub GetAccountValues(ByRef dCash As Double, ByRef dLongs As Double, ByRef dShorts As Double, ByRef dMargin As Double, ByRef dEquity As Double)
	Sub ShowEndResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub ShowAccountInfo()
	Sub ShowPositionInfo()
	Sub ShowOrderInfo()
	Sub ShowNotifications()
	Property AutoTPExecution() As Boolean
	Property DefaultQuantity() As Single
	ReadOnly Property GameModeAccountName() As String
	ReadOnly Property Client() As IBrokerClient
End Interface
