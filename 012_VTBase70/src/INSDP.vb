' Declares a bar data provider for one symbol, periodicity and compression: whole price, volume,
' date and open-interest arrays, per-record accessors, ATR values, record lookup by date, and
' factories for providers of other bar settings or symbols.
Imports System.Runtime.InteropServices

<Guid("915EA1F0-C527-457E-97D7-C77EF25904CC")> Public Interface INSDP
	ReadOnly Property ArrOpen() As Single()
	ReadOnly Property ArrHigh() As Single()
	ReadOnly Property ArrLow() As Single()
	ReadOnly Property ArrClose() As Single()
	ReadOnly Property ArrVolume() As Single()
	ReadOnly Property ArrDate() As Date()
	''' <summary>
	''' Per-record accessors exist for high, low, close, volume, date and open interest; the open
	''' price is offered only as the ArrOpen array.
	''' </summary>
	ReadOnly Property High(ByVal lRec As Integer) As Single
	ReadOnly Property Low(ByVal lRec As Integer) As Single
	ReadOnly Property Close(ByVal lRec As Integer) As Single
	ReadOnly Property Volume(ByVal lRec As Integer) As Single
	''' <summary>
	''' Date is bracketed because it is a Visual Basic keyword.
	''' </summary>
	ReadOnly Property [Date](ByVal lRec As Integer) As Date
	ReadOnly Property ATR(ByVal lRec As Integer) As Single
	''' <summary>
	''' ATREx takes the period count explicitly, whereas ATR takes only the record.
	''' </summary>
	ReadOnly Property ATREx(ByVal lRec As Integer, ByVal lPeriods As Integer) As Single
	Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP
	Function GetDPEx(ByVal sSymbol As String, _
	  ByVal sCountry As String, _
	  ByVal sExchange As String, _
	  ByVal nSymbolType As enuSymbolType, _
	  ByVal nPeriodicity As enuPeriodicity, _
	  ByVal nCompression As Short) As INSDP
	''' <summary>
	''' Same parameters as GetDPEx with bKeepReference added.
	''' </summary>
	Function GetDPExEx(ByVal sSymbol As String, _
	  ByVal sCountry As String, _
	  ByVal sExchange As String, _
	  ByVal nSymbolType As enuSymbolType, _
	  ByVal nPeriodicity As enuPeriodicity, _
	  ByVal nCompression As Short, _
	  ByVal bKeepReference As Boolean) As INSDP
	Function FindRecordByDate(ByVal dDate As Date) As Integer
	ReadOnly Property ArrOpenInt() As Single()
	ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
	Property OptionData() As IOptionable
	ReadOnly Property SupportsOptions() As Boolean
	ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
	ReadOnly Property NumRec() As Integer
	ReadOnly Property Periodicity() As enuPeriodicity
	ReadOnly Property Compression() As Short
	ReadOnly Property Symbol() As String
	ReadOnly Property SymbolType() As enuSymbolType
	ReadOnly Property Country() As String
	ReadOnly Property Exchange() As String
End Interface
