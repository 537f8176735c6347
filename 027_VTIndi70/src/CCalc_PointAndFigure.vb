Option Strict Off
Option Explicit On

''' <summary>
''' A point-and-figure chart of the highs and lows. Boxes are ParameterValue(0) apart (0, the
''' default, takes 1% of the last close, in whole ticks where the DP has a tick size); a column of
''' Xs grows while the highs reach a box above it, and turns into a column of Os when the lows
''' fall ParameterValue(1) boxes (3 by default) below its top, and the other way round. The first
''' column starts at the box of the first close. PointAndFigureData gives the columns and boxes;
''' arrays 0 to 2 (also its afData) hold at each record the index of the column it belongs to and
''' that column's top and bottom so far (-1 and 0 before the first column). The boxes depend on the
''' last close, so every Calculate works out the whole series.
''' </summary>
<ComClass(CCalc_PointAndFigureClassId, CCalc_PointAndFigureInterfaceId)> _
Public Class CCalc_PointAndFigure
    Inherits CCalcBase

    Private maoColumns() As CPNFColumn = New CPNFColumn() {}
    Private maoBoxes() As CPNFBox = New CPNFBox() {}

    Public Sub New()
        MyBase.New("Point and Figure", New Single() {0, 3}, "Column", "Column Top", "Column Bottom")
    End Sub

    Public Overrides Sub Calculate(ByVal oDP As IOTDP, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim afHigh() As Single = oDP.ArrHigh
            Dim afLow() As Single = oDP.ArrLow
            Dim afClose() As Single = oDP.ArrClose
            Dim lNumRec As Integer = oDP.NumRec
            Dim nReversal As Integer = Math.Max(1, CInt(mafParamValue(1)))
            Dim dBox As Double = mafParamValue(0)
            Dim colColumns As New List(Of CPNFColumn)
            Dim colBoxes As New List(Of CPNFBox)
            Dim oColumn As CPNFColumn = Nothing
            Dim nTop, nBottom, nHigh, nLow As Integer

            ReDim maafData(0)(lNumRec - 1)
            ReDim maafData(1)(lNumRec - 1)
            ReDim maafData(2)(lNumRec - 1)
            If lNumRec > 0 AndAlso dBox <= 0 Then
                dBox = afClose(lNumRec - 1) / 100
                If oDP.TickSize > 0 Then dBox = Math.Max(1, Math.Round(dBox / oDP.TickSize)) * oDP.TickSize
            End If

            If lNumRec > 0 AndAlso dBox > 0 Then
                nTop = CInt(Math.Floor(afClose(0) / dBox + 0.0001))
                nBottom = nTop
                For lRec As Integer = 0 To lNumRec - 1
                    nHigh = CInt(Math.Floor(afHigh(lRec) / dBox + 0.0001))
                    nLow = CInt(Math.Ceiling(afLow(lRec) / dBox - 0.0001))
                    If oColumn Is Nothing Then
                        If nHigh > nTop Then
                            oColumn = AddColumn(colColumns, colBoxes, True, nTop, nHigh, lRec, dBox)
                        ElseIf nLow < nBottom Then
                            oColumn = AddColumn(colColumns, colBoxes, False, nBottom, nLow, lRec, dBox)
                        End If
                    ElseIf oColumn.bRising Then
                        If nHigh > nTop Then
                            AddBoxes(oColumn, colColumns.Count - 1, colBoxes, nTop + 1, nHigh, lRec, dBox)
                        ElseIf nLow <= nTop - nReversal Then
                            oColumn = AddColumn(colColumns, colBoxes, False, nTop - 1, nLow, lRec, dBox)
                        End If
                    Else
                        If nLow < nBottom Then
                            AddBoxes(oColumn, colColumns.Count - 1, colBoxes, nBottom - 1, nLow, lRec, dBox)
                        ElseIf nHigh >= nBottom + nReversal Then
                            oColumn = AddColumn(colColumns, colBoxes, True, nBottom + 1, nHigh, lRec, dBox)
                        End If
                    End If

                    If oColumn Is Nothing Then
                        maafData(0)(lRec) = -1
                    Else
                        oColumn.nEndRec = lRec
                        nTop = CInt(Math.Round(oColumn.fTop / dBox))
                        nBottom = CInt(Math.Round(oColumn.fBottom / dBox))
                        maafData(0)(lRec) = colColumns.Count - 1
                        maafData(1)(lRec) = oColumn.fTop
                        maafData(2)(lRec) = oColumn.fBottom
                    End If
                Next lRec
            End If

            maoColumns = colColumns.ToArray
            maoBoxes = colBoxes.ToArray

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        atColumns = maoColumns
        nNumColumns = maoColumns.Length
        atBoxes = maoBoxes
        nNumBoxes = maoBoxes.Length
        afData = New Single()() {ArraySingleData(0), ArraySingleData(1), ArraySingleData(2)}
    End Sub

    ''' <summary>
    ''' A new column whose boxes run from box number nFrom to nTo (numbers are prices over the box
    ''' size), filled at lRec.
    ''' </summary>
    Private Function AddColumn(ByVal colColumns As List(Of CPNFColumn), ByVal colBoxes As List(Of CPNFBox), ByVal bRising As Boolean, ByVal nFrom As Integer, ByVal nTo As Integer, ByVal lRec As Integer, ByVal dBox As Double) As CPNFColumn
        Dim oColumn As New CPNFColumn
        oColumn.bRising = bRising
        oColumn.nStartRec = lRec
        oColumn.nFirstBox = colBoxes.Count
        oColumn.fTop = CSng(nFrom * dBox)
        oColumn.fBottom = oColumn.fTop
        colColumns.Add(oColumn)
        AddBoxes(oColumn, colColumns.Count - 1, colBoxes, nFrom, nTo, lRec, dBox)
        Return oColumn
    End Function

    Private Sub AddBoxes(ByVal oColumn As CPNFColumn, ByVal nColumn As Integer, ByVal colBoxes As List(Of CPNFBox), ByVal nFrom As Integer, ByVal nTo As Integer, ByVal lRec As Integer, ByVal dBox As Double)
        For nBox As Integer = nFrom To nTo Step If(nTo >= nFrom, 1, -1)
            Dim oBox As New CPNFBox
            oBox.fPrice = CSng(nBox * dBox)
            oBox.nColumn = nColumn
            oBox.nRec = lRec
            colBoxes.Add(oBox)
        Next nBox
        oColumn.nNumBoxes = colBoxes.Count - oColumn.nFirstBox
        If oColumn.bRising Then
            oColumn.fTop = CSng(nTo * dBox)
        Else
            oColumn.fBottom = CSng(nTo * dBox)
        End If
    End Sub

End Class
