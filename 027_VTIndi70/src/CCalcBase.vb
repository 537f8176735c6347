Option Strict Off
Option Explicit On

''' <summary>
''' What the calculations of this library share: their name, term and parameters, and their
''' output arrays by index. An index holds one Single, Integer or Date array, named in
''' masArrayName; upper and lower trend lines are kept apart from the arrays. Each calculation
''' supplies Calculate, and sets the defaults of its parameters and the names of its arrays in its
''' constructor.
''' </summary>
Public MustInherit Class CCalcBase
    Inherits CCalculationsBase

    Protected msName As String
    Protected mnTerm As enuTerm = enuTerm.enuTermNone
    Protected mafParamValue() As Single
    Protected masArrayName() As String
    Protected maafData()() As Single
    Protected maanData()() As Integer
    Protected maadData()() As Date
    Protected matUpperLines() As tTrendLine
    Protected matLowerLines() As tTrendLine
    ''' <summary>
    ''' The DP updates its calculations in ascending UpdateOrder: volatility (0) goes before
    ''' the others (1), so calculations that read the DP's ATR find it up to date.
    ''' </summary>
    Protected mnUpdateOrder As Integer = 1

    Protected Sub New(ByVal sName As String, ByVal afParamDefault() As Single, ByVal ParamArray asArrayName() As String)
        msName = sName
        mafParamValue = afParamDefault
        masArrayName = asArrayName
        ReDim maafData(asArrayName.Length - 1)
        ReDim maanData(asArrayName.Length - 1)
        ReDim maadData(asArrayName.Length - 1)
        ReDim matUpperLines(-1)
        ReDim matLowerLines(-1)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    ''' <summary>
    ''' The name, then "|T" and the term unless it is none, then "|" and each parameter value:
    ''' "Simple Moving Average|T0|14". The DP caches its calculations by this key.
    ''' </summary>
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Dim sID As String = msName
            If mnTerm <> enuTerm.enuTermNone Then sID = sID & "|T" & CInt(mnTerm)
            For Each fValue As Single In mafParamValue
                sID = sID & "|" & fValue.ToString(Globalization.CultureInfo.InvariantCulture)
            Next
            Return sID
        End Get
    End Property

    Public Overrides Property Term() As enuTerm
        Get
            Return mnTerm
        End Get
        Set(ByVal value As enuTerm)
            mnTerm = value
        End Set
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Return CShort(mafParamValue.Length)
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamValue(nIndex)
        End Get
        Set(ByVal value As Single)
            mafParamValue(nIndex) = value
        End Set
    End Property

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Return CShort(masArrayName.Length)
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Return masArrayName(nArrayIndex)
        End Get
    End Property

    ''' <summary>
    ''' The length of whichever array the index holds; 0 before the first Calculate.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            If nArrayIndex < maafData.Length AndAlso Not maafData(nArrayIndex) Is Nothing Then Return maafData(nArrayIndex).Length
            If nArrayIndex < maanData.Length AndAlso Not maanData(nArrayIndex) Is Nothing Then Return maanData(nArrayIndex).Length
            If nArrayIndex < maadData.Length AndAlso Not maadData(nArrayIndex) Is Nothing Then Return maadData(nArrayIndex).Length
            Return 0
        End Get
    End Property

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Return maafData(nArrayIndex)(lRec)
        End Get
        Set(ByVal value As Single)
            maafData(nArrayIndex)(lRec) = value
        End Set
    End Property

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Return maanData(nArrayIndex)(lRec)
        End Get
        Set(ByVal value As Integer)
            maanData(nArrayIndex)(lRec) = value
        End Set
    End Property

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Return maadData(nArrayIndex)(lRec)
        End Get
        Set(ByVal value As Date)
            maadData(nArrayIndex)(lRec) = value
        End Set
    End Property

    ''' <summary>
    ''' The last line that spans lRec (nStart to nStop), or one with nValid -1 when none does.
    ''' </summary>
    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            Dim atLines() As tTrendLine = If(bUpper, matUpperLines, matLowerLines)
            For j As Integer = atLines.Length - 1 To 0 Step -1
                If atLines(j).nStart <= lRec AndAlso atLines(j).nStop >= lRec Then Return atLines(j)
            Next j
            Return NoTrendLine()
        End Get
    End Property

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Return mnUpdateOrder
        End Get
    End Property

    ''' <summary>
    ''' The caller gets its own copy; Nothing where the index holds no Single array.
    ''' </summary>
    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Short) As Single()
        If maafData(nArrayIndex) Is Nothing Then Return Nothing
        Return maafData(nArrayIndex).Clone
    End Function

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Short) As Integer()
        If maanData(nArrayIndex) Is Nothing Then Return Nothing
        Return maanData(nArrayIndex).Clone
    End Function

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Short) As Date()
        If maadData(nArrayIndex) Is Nothing Then Return Nothing
        Return maadData(nArrayIndex).Clone
    End Function

    ''' <summary>
    ''' Trend lines are numbered from 0 in the order they begin; past the last one the line has
    ''' nValid -1.
    ''' </summary>
    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        Dim atLines() As tTrendLine = If(bUpper, matUpperLines, matLowerLines)
        If lTrendLineRec < 0 OrElse lTrendLineRec >= atLines.Length Then Return NoTrendLine()
        Return atLines(lTrendLineRec)
    End Function

    ''' <summary>
    ''' Only the point-and-figure calculation has columns and boxes; the others return none.
    ''' </summary>
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        atColumns = Nothing
        nNumColumns = 0
        atBoxes = Nothing
        nNumBoxes = 0
        afData = Nothing
    End Sub

    ''' <summary>
    ''' A copy with its own parameters, arrays and trend lines, so recalculating one leaves the
    ''' other as it was.
    ''' </summary>
    Public Overrides Function Clone() As INSCalculations
        Dim sNativeInfo As String = String.Empty
        Dim oCopy As CCalcBase = Nothing
        Try
            oCopy = CType(Me.MemberwiseClone(), CCalcBase)
            oCopy.mafParamValue = mafParamValue.Clone
            oCopy.maafData = maafData.Clone
            oCopy.maanData = maanData.Clone
            oCopy.maadData = maadData.Clone
            For j As Integer = 0 To maafData.Length - 1
                If Not maafData(j) Is Nothing Then oCopy.maafData(j) = maafData(j).Clone
            Next j
            For j As Integer = 0 To maanData.Length - 1
                If Not maanData(j) Is Nothing Then oCopy.maanData(j) = maanData(j).Clone
            Next j
            For j As Integer = 0 To maadData.Length - 1
                If Not maadData(j) Is Nothing Then oCopy.maadData(j) = maadData(j).Clone
            Next j
            oCopy.matUpperLines = matUpperLines.Clone
            oCopy.matLowerLines = matLowerLines.Clone
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return oCopy
    End Function

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        maafData(nArrayIndex) = afData
    End Sub

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        maanData(nArrayIndex) = anData
    End Sub

    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        maadData(nArrayIndex) = adData
    End Sub

    ''' <summary>
    ''' Sets line lTrendLineRec, adding lines up to it where there are fewer.
    ''' </summary>
    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        If bUpper Then
            If lTrendLineRec >= matUpperLines.Length Then ReDim Preserve matUpperLines(lTrendLineRec)
            matUpperLines(lTrendLineRec) = nData
        Else
            If lTrendLineRec >= matLowerLines.Length Then ReDim Preserve matLowerLines(lTrendLineRec)
            matLowerLines(lTrendLineRec) = nData
        End If
    End Sub

#Region "Helpers for the calculations"

    ''' <summary>
    ''' Sizes the Single arrays of indexes 0 to nNumArrays - 1 to lNumRec records, keeping the
    ''' values that fit, and returns the first record to compute: lStartRec, but no later than
    ''' the first record the arrays did not hold before.
    ''' </summary>
    Protected Function PrepareSingleArrays(ByVal nNumArrays As Integer, ByVal lNumRec As Integer, ByVal lStartRec As Integer) As Integer
        Dim lFirst As Integer = Math.Max(lStartRec, 0)
        For j As Integer = 0 To nNumArrays - 1
            If maafData(j) Is Nothing Then
                lFirst = 0
                ReDim maafData(j)(lNumRec - 1)
            Else
                lFirst = Math.Min(lFirst, maafData(j).Length)
                ReDim Preserve maafData(j)(lNumRec - 1)
            End If
        Next j
        Return Math.Min(lFirst, lNumRec)
    End Function

    ''' <summary>
    ''' The swing size (bars on each side of a swing point) of the term: 2 for short (and none),
    ''' 5 for medium, 10 for long.
    ''' </summary>
    Protected Function TermSwingBars() As Integer
        Select Case mnTerm
            Case enuTerm.enuTermMedium
                Return 5
            Case enuTerm.enuTermLong
                Return 10
            Case Else
                Return 2
        End Select
    End Function

    ''' <summary>
    ''' The true range of lRec: its high or the previous close, whichever is higher, less its low
    ''' or the previous close, whichever is lower; the first record has high less low.
    ''' </summary>
    Protected Shared Function TrueRange(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal lRec As Integer) As Single
        If lRec = 0 Then Return afHigh(0) - afLow(0)
        Return Math.Max(afHigh(lRec), afClose(lRec - 1)) - Math.Min(afLow(lRec), afClose(lRec - 1))
    End Function

    ''' <summary>
    ''' The average of afValues over the nPeriods records ending at lRec; the first records average
    ''' the records there are.
    ''' </summary>
    Protected Shared Function WindowAverage(ByVal afValues() As Single, ByVal nPeriods As Integer, ByVal lRec As Integer) As Single
        Dim lFirst As Integer = Math.Max(0, lRec - Math.Max(nPeriods, 1) + 1)
        Dim dSum As Double
        For j As Integer = lFirst To lRec
            dSum = dSum + afValues(j)
        Next j
        Return CSng(dSum / (lRec - lFirst + 1))
    End Function

    ''' <summary>
    ''' Like WindowAverage, the median: the middle value, or the mean of the two middle values.
    ''' </summary>
    Protected Shared Function WindowMedian(ByVal afValues() As Single, ByVal nPeriods As Integer, ByVal lRec As Integer) As Single
        Dim lFirst As Integer = Math.Max(0, lRec - Math.Max(nPeriods, 1) + 1)
        Dim afWindow(lRec - lFirst) As Single
        Array.Copy(afValues, lFirst, afWindow, 0, afWindow.Length)
        Array.Sort(afWindow)
        Dim nMiddle As Integer = afWindow.Length \ 2
        If afWindow.Length Mod 2 = 1 Then Return afWindow(nMiddle)
        Return (afWindow(nMiddle - 1) + afWindow(nMiddle)) / 2
    End Function

    ''' <summary>
    ''' A swing high (bHigh) or low at lRec: a high above those of the nBars records before it
    ''' and not below those of the nBars after it (a low the other way round). It needs nBars
    ''' records on each side.
    ''' </summary>
    Protected Shared Function IsSwing(ByVal afValues() As Single, ByVal bHigh As Boolean, ByVal lRec As Integer, ByVal nBars As Integer, ByVal lNumRec As Integer) As Boolean
        If lRec < nBars OrElse lRec + nBars > lNumRec - 1 Then Return False
        Dim nSign As Integer = If(bHigh, 1, -1)
        For k As Integer = 1 To nBars
            If nSign * (afValues(lRec) - afValues(lRec - k)) <= 0 Then Return False
            If nSign * (afValues(lRec) - afValues(lRec + k)) < 0 Then Return False
        Next k
        Return True
    End Function

    Protected Shared Function NoTrendLine() As tTrendLine
        Dim tLine As tTrendLine
        tLine.nStart = -1
        tLine.nBroken = -1
        tLine.nStop = -1
        tLine.nStopValid = -1
        tLine.nValid = -1
        Return tLine
    End Function

#End Region

End Class
