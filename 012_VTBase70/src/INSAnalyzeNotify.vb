' Callback contract through which analysis results for one symbol, bar setting and profile are
' pushed: strategy votes with current and previous signals and advances, and pattern findings.
Option Strict On
Option Explicit On 
Imports Microsoft.Win32
Imports System.Runtime.InteropServices


<Guid("0b93a1f6-78df-4fa6-afe8-88907647c5d7")> Public Interface INSAnalyzeNotify
	ReadOnly Property Name() As String
	Sub NotifyVote(ByVal sSymbol As String, _
	ByVal sCountry As String, _
	ByVal sExchange As String, _
	ByVal nSymbolType As enuSymbolType, _
	ByVal nPeriodicity As enuPeriodicity, _
	ByVal nCompression As Short, _
	ByVal sProfile As String, _
	ByVal sStrategy As String, _
	ByVal nCurrentSignal As Int32, _
	ByVal nCurrentAdv As Short, _
	ByVal nPreviousSignal As Int32, _
	ByVal nPreviousAdv As Short, _
	ByVal nCurrentSignalOP As Int32, _
	ByVal nPreviousSignalOP As Int32)
	''' <summary>
	''' tPatternInfo is ByRef, so the receiver may resize or replace the array the notifier holds.
	''' </summary>
	Sub NotifyPattern(ByVal sSymbol As String, _
	  ByVal sCountry As String, _
	  ByVal sExchange As String, _
	  ByVal nSymbolType As enuSymbolType, _
	  ByVal nPeriodicity As enuPeriodicity, _
	  ByVal nCompression As Short, _
	  ByVal sProfile As String, _
	  ByRef tPatternInfo() As TypePatternInfo)
End Interface
