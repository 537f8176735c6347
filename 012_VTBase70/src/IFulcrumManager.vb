' Declares the manager of a program's fulcrums: adding, editing, deleting and clearing them,
' showing their list and editor, and the analysis steps that compute levels, test arming and turn
' a bar into an order action. Fulcrums hands them back as a SortedList. The manager is
' IDisposable, so its owner must dispose it when done.
Imports System.Runtime.InteropServices

<Guid("0A0BB159-7744-4C88-A0B5-7D9343AF3E0A")> Public Interface IFulcrumManager
	Inherits IDisposable
	Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
	Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)
	Sub BringEditorToFront()
	Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
	Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean
	''' <summary>
	''' The ByRef parameters let the implementation replace the fulcrum, template, entry type and
	''' both position strings the caller holds; the CStrategyBlockBase delegate is handed in for the
	''' implementation to call.
	''' </summary>
	Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, _
	  ByRef oTemplate As ITradePlanTemplate, _
	  ByRef nEntryType As ITradePlan.enuEntryType, _
	  ByRef sPositionLong As String, _
	  ByRef sPositionShort As String, _
	  ByVal sPath As String, _
	  ByVal sUniqueID As String, _
	  ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, _
	  ByVal bBlockReadOnly As Boolean) As Boolean
	Function InitializeFulcrum() As IFulcrum
	''' <summary>
	''' Returns an order action for the fulcrum given the activated and current record indexes, and
	''' reports a cushion level through the ByRef fOrderCushionLevel as a second result.
	''' </summary>
	Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction
	Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean
	Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean
	''' <summary>
	''' oFulcrum is ByRef, so the implementation may swap in a different fulcrum object, not only
	''' change the one passed.
	''' </summary>
	Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)
	Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
	Function ClearFulcrums() As Boolean
	Sub ShowFulcrumList()
	Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub CloseAnyEditSession()
	''' <summary>
	''' A Sub whose result comes back through the ByRef ITradePlan.TypeTradePlanState structure the
	''' caller supplies.
	''' </summary>
	Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)
	Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean
	Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
	Function Fulcrums() As SortedList
End Interface
