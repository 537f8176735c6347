Option Strict On
Option Explicit On

''' <summary>
''' The technical scans of the symbol lists (goTechnicalScans): their technical rules saved as VBA
''' formula modules, compiled and run on each symbol by the VBA script host (006). The host is not
''' part of this program, so nothing implements this and goTechnicalScans stays Nothing: compiling
''' a list, and evaluating one with a technical or quote rule, fails and logs the error.
''' </summary>
Public Interface ITechnicalScans

    Sub DeleteList(ByVal oList As CSymbolList)
    Sub DeleteAllTechnicalFormulaLists()
    Sub SaveFormulaToVBAPath(ByVal sListFileName As String, ByVal sModuleName As String, ByVal sFormula As String)
    Sub Compile(ByVal sListFileName As String, ByRef sErrors As String)
    Function Evaluate(ByVal tSymbol As TypeSymbol, ByVal oFormula As VTVBA70.CVBATechnicalFormula) As Boolean

End Interface
