' Declares an indicator calculation object: named, tied to a term, with indexed parameters and a
' set of named output arrays of Single, Integer or Date records, plus upper and lower trend lines
' and point-and-figure data. Calculate takes a data provider and a starting record, and Clone
' gives a separate calculation of the same kind.
Imports System.Runtime.InteropServices

<Guid("DE110BD9-3EBF-48AD-A3D1-17ABAB89F20F")> Public Interface INSCalculations
	ReadOnly Property Name() As String
	ReadOnly Property UniqueID() As String
	Property Term() As enuTerm
	ReadOnly Property NumParameters() As Short
	Property ParameterValue(ByVal nIndex As Integer) As Single
	ReadOnly Property NumArrays() As Short
	ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
	ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
	Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
	Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
	Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
	ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
	ReadOnly Property UpdateOrder() As Integer
	Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
	Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
	Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
	Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
	''' <summary>
	''' All five parameters are ByRef outputs: column and box arrays, their counts, and a jagged
	''' Single array.
	''' </summary>
	Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, _
	  ByRef nNumColumns As Integer, _
	  ByRef atBoxes() As CPNFBox, _
	  ByRef nNumBoxes As Integer, _
	  ByRef afData()() As Single)
	Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
	Function Clone() As INSCalculations
	''' <summary>
	''' The Set* methods take their arrays ByRef, so the implementation may keep or replace the
	''' caller's array reference.
	''' </summary>
	Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
	Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
	Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
	Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
End Interface
