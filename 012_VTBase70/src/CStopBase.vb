Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Base of the exit stops that IOTUtility.CreateStop makes by ProgID. A stop sets the exit of a
''' trade through CalculateExit, derives its first parameter from a stop level through
''' CalculateParam and draws its levels through Plot. Its parameters are those of CPlottableBase,
''' indexed P1 to P3; the trade plan sets them and the INSStops options (Unit, EntryCalcOption,
''' UseClosePrice, Active). It draws one line, red and solid unless the plan sets another.
''' </summary>
Public MustInherit Class CStopBase
    Inherits CPlottableBase
    Implements INSStops

    Private Const CLASS_PREFIX As String = "CStops_"

    Protected Const P1 As Integer = 0
    Protected Const P2 As Integer = 1
    Protected Const P3 As Integer = 2

    ''' <summary>
    ''' The exit codes the stops set in TypeExitInfo.nSigExit.
    ''' </summary>
    Public Enum TL1StopCodes
        ToClosePosition = enuStops.enuStopPositionFixedLoss
        ToClosePositionBeforeExpire = enuStops.enuStopOptionExpiration
    End Enum

    Protected mnUnit As enuPriceUnit
    Private mnEntryCalcOption As INSStops.enuEntryCalcOptions
    Private mnTerm As enuTerm
    Private mbUseClosePrice As Boolean
    Private mbActive As Boolean

    Protected Sub New()
        ReDim manLineColor(0)
        ReDim manLineStyle(0)
        ReDim manLineWidth(0)
        manLineColor(0) = ColorTranslator.ToWin32(LineColorDefault(0))
        manLineStyle(0) = LineStyleDefault(0)
        manLineWidth(0) = 1
    End Sub

#Region " The stop's rule "

    ''' <summary>
    ''' Sets the exit of a trade entered at lEntryRec: the caller sets tExitInfo.nExitBar to the
    ''' last record to test, and the stop moves it to the record where it fires and sets the levels,
    ''' nSigExit and bActive. aoPositions holds the legs of a position-based stop's position.
    ''' </summary>
    Public MustOverride Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef tExitInfo As INSStops.TypeExitInfo)

    ''' <summary>
    ''' Sets the adjustable parameter from the stop level fStopLevel at lEndRec. The base sets none.
    ''' </summary>
    Public Overridable Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, ByVal aoPositions() As CPositionInfo)
    End Sub

    ''' <summary>
    ''' Draws the stop's levels for the trades of oSignals. The base draws nothing.
    ''' </summary>
    Public Overridable Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
    End Sub

    Public Overridable ReadOnly Property Summary() As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' True for a stop on the value of a whole position (fEntryValue is then the position's
    ''' premium), False for one on the price.
    ''' </summary>
    Public Overridable ReadOnly Property PositionBased() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' True for the parameter that CalculateParam sets. The base has none.
    ''' </summary>
    Default Public Overridable ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A stop is a class of a plug-in assembly, so one that could be made is compiled.
    ''' </summary>
    Public Overridable ReadOnly Property Compiled() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The class name without its "CStops_" prefix: PositionFixedLoss for CStops_PositionFixedLoss.
    ''' </summary>
    Public Overridable ReadOnly Property Name() As String
        Get
            Dim sName As String = Me.GetType.Name
            If sName.StartsWith(CLASS_PREFIX) AndAlso sName.Length > CLASS_PREFIX.Length Then Return sName.Substring(CLASS_PREFIX.Length)
            Return sName
        End Get
    End Property

    ''' <summary>
    ''' The name of parameter nIndex after the constant the stops index it with: P1 for index 0.
    ''' </summary>
    Public Overridable ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Return "P" & CStr(nIndex + 1)
        End Get
    End Property

    ''' <summary>
    ''' The value the parameter is fixed at; a stop is not optimized, so it is its value.
    ''' </summary>
    Public ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamValue(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Orders stops by name, then by their number of parameters and their values; 0 for the same
    ''' stop with the same parameters.
    ''' </summary>
    Public Function CompareTo(ByVal oStop As CStopBase) As Integer
        Dim nResult As Integer = String.Compare(Name, oStop.Name, StringComparison.OrdinalIgnoreCase)

        If nResult = 0 Then nResult = NumParameters.CompareTo(oStop.NumParameters)
        For i As Integer = 0 To NumParameters - 1
            If nResult <> 0 Then Exit For
            nResult = mafParamValue(i).CompareTo(oStop.ParameterValue(i))
        Next i
        Return nResult
    End Function

    ''' <summary>
    ''' The base holds nothing to release.
    ''' </summary>
    Public Overridable Sub Dispose()
    End Sub

#End Region

#Region " Lines "

    Public ReadOnly Property NumLines() As Integer
        Get
            If manLineColor Is Nothing Then Return 0
            Return manLineColor.Length
        End Get
    End Property

    Public Property LineColor(ByVal nIndex As Integer) As Color
        Get
            Return ColorTranslator.FromWin32(manLineColor(nIndex))
        End Get
        Set(ByVal Value As Color)
            manLineColor(nIndex) = ColorTranslator.ToWin32(Value)
        End Set
    End Property

    Public Overridable ReadOnly Property LineColorDefault(ByVal nIndex As Integer) As Color
        Get
            Return Color.Red
        End Get
    End Property

    Public Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
        Get
            Return manLineStyle(nIndex)
        End Get
        Set(ByVal Value As enuLineStyle)
            manLineStyle(nIndex) = Value
        End Set
    End Property

    Public Overridable ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
        Get
            Return enuLineStyle.enuLineStyleSolid
        End Get
    End Property

    Public Property LineWidth(ByVal nIndex As Integer) As Short
        Get
            Return manLineWidth(nIndex)
        End Get
        Set(ByVal Value As Short)
            manLineWidth(nIndex) = Value
        End Set
    End Property

#End Region

#Region " Helpers of the stops "

    ''' <summary>
    ''' The level rounded to the nearest multiple of the tick size; unchanged for no tick size.
    ''' </summary>
    Protected Shared Function RoundLevel(ByVal fLevel As Single, ByVal dTickSize As Double) As Single
        If dTickSize <= 0 Then Return fLevel
        Return CSng(Math.Round(fLevel / dTickSize) * dTickSize)
    End Function

    ''' <summary>
    ''' Adds the levels afLevels of records lStartRec to lEndRec to the lines of a plot: one line,
    ''' drawn with the settings nStyleIndex, for each run of records with a level (0 is none).
    ''' afX/afY receive each line's records and levels, anPlotEnd its last record, anStyleIndex
    ''' nStyleIndex, and nNumLines counts the lines.
    ''' </summary>
    Protected Sub PlotPolyLine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal afLevels() As Single, ByVal nStyleIndex As Integer, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anPlotEnd() As Integer, ByRef anStyleIndex() As Short, ByRef nNumLines As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim colX As New Generic.List(Of Single)
            Dim colY As New Generic.List(Of Single)

            For lRec As Integer = lStartRec To lEndRec
                If afLevels(lRec) <> 0 Then
                    colX.Add(lRec)
                    colY.Add(afLevels(lRec))
                End If
                If colX.Count > 0 AndAlso (afLevels(lRec) = 0 OrElse lRec = lEndRec) Then
                    ReDim Preserve afX(nNumLines)
                    ReDim Preserve afY(nNumLines)
                    ReDim Preserve anPlotEnd(nNumLines)
                    ReDim Preserve anStyleIndex(nNumLines)
                    afX(nNumLines) = colX.ToArray
                    afY(nNumLines) = colY.ToArray
                    anPlotEnd(nNumLines) = CInt(colX(colX.Count - 1))
                    anStyleIndex(nNumLines) = CShort(nStyleIndex)
                    nNumLines += 1
                    colX.Clear()
                    colY.Clear()
                End If
            Next lRec
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Draws in the price zone of oPlot the lines PlotPolyLine made that reach into lStartRec to
    ''' lEndRec, each with the color, style and width of its style index.
    ''' </summary>
    Protected Sub PlotPriceMultiPolyLine(ByVal oPlot As CSystemPlotBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal afX()() As Single, ByVal afY()() As Single, ByVal anPlotEnd() As Integer, ByVal anStyleIndex() As Short, ByVal nNumLines As Integer, ByVal alLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim colLines As New Generic.List(Of Integer)
            Dim nMaxPoints As Integer

            For i As Integer = 0 To nNumLines - 1
                If afX(i)(0) <= lEndRec AndAlso anPlotEnd(i) >= lStartRec Then
                    colLines.Add(i)
                    nMaxPoints = Math.Max(nMaxPoints, afX(i).Length)
                End If
            Next i
            If colLines.Count = 0 Then Exit Sub

            Dim afPlotX(colLines.Count - 1, nMaxPoints - 1) As Single
            Dim afPlotY(colLines.Count - 1, nMaxPoints - 1) As Single
            Dim anBox(colLines.Count - 1) As Integer
            Dim anNumPoints(colLines.Count - 1) As Integer
            Dim anPlotStyle(colLines.Count - 1) As Short

            For n As Integer = 0 To colLines.Count - 1
                Dim i As Integer = colLines(n)
                anNumPoints(n) = afX(i).Length
                anPlotStyle(n) = anStyleIndex(i)
                For j As Integer = 0 To afX(i).Length - 1
                    afPlotX(n, j) = afX(i)(j)
                    afPlotY(n, j) = afY(i)(j)
                Next j
            Next n
            oPlot.PlotPriceMultiPolyLine(afPlotX, afPlotY, anBox, anNumPoints, anPlotStyle, colLines.Count, alLineColor, anLineStyle, anLineWidth)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

#Region " INSStops "

    ''' <summary>
    ''' True for a stop that limits a loss, False for one that takes a profit.
    ''' </summary>
    Public Overridable ReadOnly Property StopLossType() As Boolean Implements INSStops.StopLossType
        Get
            Return True
        End Get
    End Property

    Public Property UseClosePrice() As Boolean Implements INSStops.UseClosePrice
        Get
            Return mbUseClosePrice
        End Get
        Set(ByVal Value As Boolean)
            mbUseClosePrice = Value
        End Set
    End Property

    ''' <summary>
    ''' The unit of the stop's distance parameter.
    ''' </summary>
    Public Property Unit() As enuPriceUnit Implements INSStops.Unit
        Get
            Return mnUnit
        End Get
        Set(ByVal Value As enuPriceUnit)
            mnUnit = Value
        End Set
    End Property

    Public Property EntryCalcOption() As INSStops.enuEntryCalcOptions Implements INSStops.EntryCalcOption
        Get
            Return mnEntryCalcOption
        End Get
        Set(ByVal Value As INSStops.enuEntryCalcOptions)
            mnEntryCalcOption = Value
        End Set
    End Property

    Public Property Term() As enuTerm Implements INSStops.Term
        Get
            Return mnTerm
        End Get
        Set(ByVal Value As enuTerm)
            mnTerm = Value
        End Set
    End Property

    Public Overridable ReadOnly Property TermUsed() As Boolean Implements INSStops.TermUsed
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property CalcOptionUsed() As Boolean Implements INSStops.CalcOptionUsed
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' A stop is on the price unless it is on the position's value.
    ''' </summary>
    Public Overridable ReadOnly Property PriceBased() As Boolean Implements INSStops.PriceBased
        Get
            Return Not PositionBased
        End Get
    End Property

    Public Overridable ReadOnly Property ActiveOptionUsed() As Boolean Implements INSStops.ActiveOptionUsed
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Set by the trade plan when the stop is always active.
    ''' </summary>
    Public Property Active() As Boolean Implements INSStops.Active
        Get
            Return mbActive
        End Get
        Set(ByVal Value As Boolean)
            mbActive = Value
        End Set
    End Property

    Private Sub INSStops_CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef tExitInfo As INSStops.TypeExitInfo) Implements INSStops.CalculateExit
        CalculateExit(bLong, CType(oDP, CNSDPBase), CType(oIndicators, CIndicatorLibBase), lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, aoPositions, tExitInfo)
    End Sub

    Private Sub INSStops_CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, ByVal aoPositions() As CPositionInfo) Implements INSStops.CalculateParam
        CalculateParam(fEntryValue, fStopLevel, CType(oDP, CNSDPBase), CType(oIndicators, CIndicatorLibBase), lEntryRec, lEndRec, bLong, aoPositions)
    End Sub

    Private Sub INSStops_Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short) Implements INSStops.Plot
        Plot(CType(oDP, CNSDPBase), CType(oSignals, CSignalsBase), CType(oIndicators, CIndicatorLibBase), CType(oPlot, CSystemPlotBase), anLongAdvisor, anShortAdvisor)
    End Sub

#End Region

End Class
