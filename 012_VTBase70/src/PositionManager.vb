' Contracts for two position stores. IPositionCollection holds IPositionManager objects and also
' exposes the IPosition items inside them. A manager is found either by the five-part key of
' account, symbol, country, exchange and symbol type, or by a string ID. IPositionHistoryList is
' an index-based list of single IPosition records, with lookups that can be narrowed by closing
' date.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
<Guid("040D999B-9A2C-43D7-BA7B-6B2AFB7AF0E8")>
Public Interface IPositionCollection
    ' Position Collection provides acces to PositionManagers on a per
    ' acount basis.  PositionManagers maintain a list of positions.
    ' PositionCollection therefore maintains and entire portfolio of positions
    ' on a per account basis.

#Region "IPositionCollection interface"
    ' IPositionCollection methods
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' Results come through four parallel ByRef arrays, one per key part, beside an Integer result.
    ''' A caller must pass variables, not expressions, to receive the filled arrays.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer

    Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As Generic.List(Of IPositionManager)
    ReadOnly Property SubPositions() As Generic.List(Of IPosition)
    ''' <summary>
    ''' Array-returning twin of SubPositions, for callers that take arrays rather than Generic.List.
    ''' </summary>
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
#End Region
End Interface

<Guid("413F9F98-617D-4951-9BED-B0DCAF7FA77C")>
Public Interface IPositionHistoryList

#Region "IPositionHistoryList interface"
    ' IPositionHistoryList methods
    Sub ClearPositions()
    ''' <summary>
    ''' AddPosition returns an Integer here, unlike the Sub of the same name in IPositionCollection.
    ''' </summary>
    Function AddPosition(ByVal oHistPosition As IPosition) As Integer
    Sub RemovePosition(ByVal oHistPosition As IPosition)
    Sub RemovePositionAt(ByVal nIndex As Integer)
    Function IndexOfPosition(ByVal oHistPosition As IPosition) As Integer
    Function PositionsByAccount(ByVal sAccountName As String) As IPosition()
    Function PositionsByAccount(ByVal sAccountName As String, ByVal dClosedDate As Date) As IPosition()

    ' IPositionHistoryList properties
    Default Property Position(ByVal nIndex As Integer) As IPosition
    ''' <summary>
    ''' Parameterized ReadOnly property; together with the parameterless overload below, it mirrors
    ''' the two PositionsByAccount overloads, one of them filtered by closing date.
    ''' </summary>
    ReadOnly Property Positions(ByVal dClosedDate As Date) As IPosition()
    ReadOnly Property Positions() As IPosition()
    ReadOnly Property NumPositions() As Integer
#End Region
End Interface
