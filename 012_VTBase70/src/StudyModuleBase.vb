' COM interfaces for two analysis modules that share the members Initialize, taking a parent
' handle and a settings flag, ShowUI, Analyze and Dispose. The seasonality module takes the symbol
' key in ShowUI and adds a market-relative mode with a reference symbol. The pair-trader module
' shows its UI without arguments and can set the number of bars displayed.
Option Strict On
Option Explicit On


Imports System
Imports System.Runtime.InteropServices


#Region "SeasonalityModuleBase Interface"

<Guid("C36046D3-A451-4650-A868-7A6782D782A9")>
Public Interface ISeasonalityModuleBase

    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)

    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Sub Dispose()

    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    Property MarketRelative() As Boolean

    Property ReferenceSymbol() As String

End Interface

#End Region

#Region "PairTraderModuleBase Interface"
<Guid("736647BC-19F9-4ee2-BA51-787143C8FA22")>
Public Interface IPairTraderModuleBase
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)

    Sub ShowUI()

    Sub Dispose()

    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)
End Interface

#End Region
