' Declares the COM contract for a manager of named setups, which holds a default setup name, a
' flag about using it when there is no signal, and the setup list. Callers reach a setup either
' through the default indexer or through TryGetSetup, which returns a Boolean and passes the setup
' back by reference. Timeframe strings convert to and from a periodicity and compression pair, and
' the colour helpers map between colour values and indexes. The drawing and tooltip helpers
' combine the active timeframe with a setup data string.
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM interface identity, so changing it or the order of members breaks
''' existing COM clients.
''' </summary>
<Guid("F2E68601-7344-4d2a-A4F4-20379DF73C8B")> _
Public Interface IEasySetupManager


    Property DefaultSetup() As String

    Property UseDefaultSetupWhenNoSignal() As Boolean

    ReadOnly Property NumSquaresDefined() As Integer

    ReadOnly Property Setups() As IList(Of IEasySetup)

    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup

    Sub Load(ByVal sPath As String)

    Sub Save()

    Sub Compile()

    Sub Dispose()

    Function Edit() As Boolean

    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean

    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, _
                            ByRef nCompression As Short) As Boolean

    Function GetColorIndex(ByVal nColor As Integer) As Integer

    Function GetColor(ByVal nColorIndex As Integer) As Integer

    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer

    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean

    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity,
                                    ByVal nActiveCompression As Integer,
                                    ByVal sSetupData As String,
                                    ByRef anColors() As Integer,
                                    ByRef abCurrentTimeframe() As Boolean) As Integer

    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity,
                                ByVal nActiveCompression As Integer,
                                ByVal sSetupData As String,
                                ByVal nSubColIndex As Integer) As String

End Interface
