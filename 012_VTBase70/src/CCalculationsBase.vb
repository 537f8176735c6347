Option Strict Off
Option Explicit On

''' <summary>
''' Base of the calculations that a price series holds and keeps up to date.
''' </summary>
Public MustInherit Class CCalculationsBase
    Implements INSCalculations

    ''' <summary>
    ''' Every member is MustOverride and implements the matching member of INSCalculations one for
    ''' one, so the base holds no state and no code, and a derived class supplies all of the
    ''' behavior. Data lives in NumArrays arrays chosen by nArrayIndex. Each array can be read or
    ''' written one record at a time or handed over whole, as Single, Integer or Date values. Trend
    ''' lines, point-and-figure output, Calculate and Clone complete the contract.
    ''' </summary>
    Public MustOverride ReadOnly Property Name() As String Implements INSCalculations.Name
    Public MustOverride ReadOnly Property UniqueID() As String Implements INSCalculations.UniqueID
    Public MustOverride Property Term() As enuTerm Implements INSCalculations.Term
    Public MustOverride ReadOnly Property NumParameters() As Short Implements INSCalculations.NumParameters
    ''' <summary>
    ''' The index is an Integer even though NumParameters is a Short, as INSCalculations declares
    ''' it.
    ''' </summary>
    Public MustOverride Property ParameterValue(ByVal nIndex As Integer) As Single Implements INSCalculations.ParameterValue
    Public MustOverride ReadOnly Property NumArrays() As Short Implements INSCalculations.NumArrays
    Public MustOverride ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String Implements INSCalculations.ArrayName
    Public MustOverride ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer Implements INSCalculations.ArrayNumRec
    ''' <summary>
    ''' SingleData, IntegerData and DateData read or write record lRec of array nArrayIndex; the
    ''' caller picks the typed view that matches that array.
    ''' </summary>
    Public MustOverride Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single Implements INSCalculations.SingleData
    Public MustOverride Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer Implements INSCalculations.IntegerData
    Public MustOverride Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date Implements INSCalculations.DateData
    Public MustOverride ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine Implements INSCalculations.TrendLineDataByRecord
    Public MustOverride ReadOnly Property UpdateOrder() As Integer Implements INSCalculations.UpdateOrder
    Public MustOverride Function ArraySingleData(ByVal nArrayIndex As Short) As Single() Implements INSCalculations.ArraySingleData
    Public MustOverride Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer() Implements INSCalculations.ArrayIntegerData
    Public MustOverride Function ArrayDateData(ByVal nArrayIndex As Short) As Date() Implements INSCalculations.ArrayDateData
    Public MustOverride Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine Implements INSCalculations.TrendLineData
    ''' <summary>
    ''' Every argument is ByRef and is filled by the implementation. The columns and boxes come back
    ''' with their counts in nNumColumns and nNumBoxes, and each CPNFColumn locates its boxes in
    ''' atBoxes through nFirstBox and nNumBoxes.
    ''' </summary>
    Public MustOverride Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single) Implements INSCalculations.PointAndFigureData
    Public MustOverride Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer) Implements INSCalculations.Calculate
    Public MustOverride Function Clone() As INSCalculations Implements INSCalculations.Clone
    ''' <summary>
    ''' The setters take the arrays ByRef, as the interface declares them, so an implementation may
    ''' replace the caller's reference as well as read from it.
    ''' </summary>
    Public MustOverride Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single) Implements INSCalculations.SetArraySingleData
    Public MustOverride Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer) Implements INSCalculations.SetArrayIntegerData
    Public MustOverride Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date) Implements INSCalculations.SetArrayDateData
    Public MustOverride Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine) Implements INSCalculations.SetTrendLineData

End Class
