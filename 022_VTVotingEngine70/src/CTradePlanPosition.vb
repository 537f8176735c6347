''' <summary>
''' One position leg. Its arrays stay Nothing until dimensioned, so indexing them earlier throws
''' NullReferenceException.
''' </summary>
Friend Class CTradePlanPosition
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As VTBase70.enuSymbolType
    Public oSymbolX As VTBase70.CSymbolX
    Public oProfitData As VTBase70.IProfitData
    Public nLegID As Integer
    Public nOrderClass As VTBase70.IOrder.enuOrderClass
    ''' <summary>
    ''' Single holds only about seven significant digits, so large quantities or prices lose
    ''' precision in their lowest digits.
    ''' </summary>
    Public fClosableQuantity As Single
    Public fPrevOrderPrice As Single
    Public fLastOrderPrice As Single
    Public fUnderlyerAtEntry As Single
    Public nLastOrderRec As Integer
    ''' <summary>
    ''' Declared without bounds, so each array gets its size only from a ReDim, and a ReDim without
    ''' Preserve discards the values it held.
    ''' </summary>
    Public afReturnNet() As Single
    Public afReturnGross() As Single
    Public afTimeWidth() As Single
    Public afAmountInvested() As Single
    Public nNumPlanExits As Integer
    Public nExpirationRec As Integer
    ''' <summary>
    ''' Held as Double, unlike the Single price fields above, so copying it into one of them narrows
    ''' the value.
    ''' </summary>
    Public dEntryPrice As Double
    Public nNumOrders As Integer
End Class
