' Declares the COM-visible contract for a price-level trigger object: its identity, symbol and bar
' settings, the fulcrum and trading cushion bands, activation dates and period counters, and the
' rules and direction used for arming and trading. Its lifecycle is typed by enuFulcrumState, and
' IComparable lets a set of them be ordered.
Option Strict On
Option Explicit On 
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed Guid pins the COM interface identity, so changing it breaks COM clients already bound
''' to this interface.
''' </summary>
<Guid("AB1D6FF4-38DD-49BD-B472-5A3E1F8A6E09")> Public Interface IFulcrum
	Inherits IComparable
	Function Initialize() As IFulcrum
       ''' <summary>
       ''' Clone yields a new IFulcrum, whereas CopyProperties takes the source as its argument and
       ''' fills the existing instance.
       ''' </summary>
       Function Clone() As IFulcrum
	Sub CopyProperties(ByVal oFulcrum As IFulcrum)

	''' <summary>
	''' The armed rule and the trade rule are separate enum types with identical member names, so
	''' under Option Strict On a value of one needs an explicit conversion to be stored in a
	''' property of the other.
	''' </summary>
	<Guid("37beffca-ce9b-4a2c-9284-66982d96619c")> Enum enuFulcrumArmedRule
		enuLastTradeCrossesLevel ' based on the last trade
		enuBarClosesThruLevel ' based on Close
	End Enum

	<Guid("881d401d-ff8f-41ac-acdd-3102bb0c0dda")> Enum enuFulcrumTradeCondition
		enuLong
		enuShort
		enuBoth
	End Enum

	''' <summary>
	''' States start at 1, so 0, the default of an unassigned enuFulcrumState, matches no named
	''' member.
	''' </summary>
	<Guid("14608bea-4127-4d1e-b310-c2cffc17bfbc")> Enum enuFulcrumState
		enuActive = 1
		enuArmed = 2
		enuFired = 3
		enuInTrade = 4
		enuExpired = 5
	End Enum

	<Guid("c89702c8-b989-4af5-ade1-3d817cd8d1cb")> Enum enuFulcrumTradeRule
		enuLastTradeCrossesLevel ' based on the last trade
		enuBarClosesThruLevel ' based on Close
	End Enum

	Property FulcrumID() As Integer
       Property State() As enuFulcrumState
	Property AdjustPosition() As Boolean
	Property ATRPeriods() As Integer
       ''' <summary>
       ''' ArmedCondition reuses the Long/Short/Both condition type rather than a dedicated armed
       ''' enum.
       ''' </summary>
       Property ArmedCondition() As enuFulcrumTradeCondition

       Property Broker() As String
       Property Symbol() As String
       Property Country() As String
       Property Exchange() As String
       Property SymbolType() As enuSymbolType
       Property Periodicity() As enuPeriodicity
       Property Compression() As Short
       Property Date1() As Date
       Property Date2() As Date
	Property DateActivated() As Date
	Property DateExpired() As Date
	Property DateLastAnalyzed() As Date
       Property Price1() As Single
       Property Price2() As Single
       ''' <summary>
       ''' Each cushion group pairs an on/off flag, a size, an IOrder.enuOffsetUnit unit and upper
       ''' and lower level properties; the trading and fulcrum groups are independent.
       ''' </summary>
       Property TradingCushionActive() As Boolean
       Property TradingCushion() As Single
       Property TradingCushionUnit() As IOrder.enuOffsetUnit
       Property TradingUpperCushionLevel() As Single
       Property TradingLowerCushionLevel() As Single
       Property FulcrumCushionActive() As Boolean
       Property FulcrumCushion() As Single
       Property FulcrumCushionUnit() As IOrder.enuOffsetUnit
       Property FulcrumUpperCushionLevel() As Single
       Property FulcrumLowerCushionLevel() As Single
       Property FulcrumLevel() As Single
	Property RespectSignalDirection() As Boolean
	Property AlwaysActive() As Boolean
	Property PeriodsActive() As Integer
	Property PeriodsRemaining() As Integer
	Property AccountName() As String
	Property InitialQuantity() As Single
	Property TradePlan() As String
	Property ArmedRule() As enuFulcrumArmedRule
	Property TradeRule() As enuFulcrumTradeRule
	Property TradeCondition() As enuFulcrumTradeCondition
	Property ReActivateCount() As Integer
	''' <summary>
	''' Active is the only read-only property, so callers can read it but never set it through this
	''' interface.
	''' </summary>
	ReadOnly Property Active() As Boolean
	Property ArmWithinZone() As Boolean
End Interface
