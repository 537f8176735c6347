' Declares a module initialized with a parent handle and a load-settings flag, which then shows
' its UI for, or analyzes, one symbol, optionally reloading data.
Imports System.Runtime.InteropServices

<Guid("E09F52D0-CFCC-40C6-82AD-8AD69BA1D5CF")> Public Interface IMoneyZoneModuleBase
	Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
	Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub Dispose()
	Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
End Interface
