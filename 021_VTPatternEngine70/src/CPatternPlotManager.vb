Option Strict On
Option Explicit On

Imports VTBase70

''' <summary>
''' The pattern settings the analysis reads: whether patterns are analysed, and whether they show
''' everywhere or only within RightEdge bars of the last one. The pattern recognizers are plug-ins
''' that are not in this repository, so PatternsEnabled starts False and a readout holds no
''' pattern.
''' </summary>
Public Class CPatternPlotManager
    Public Enum enuPatternVisibility
        PCV_All
        PCV_RightEdge
    End Enum

    Public Property PatternsEnabled As Boolean
    Public Property PatternVisibility As enuPatternVisibility
    Public Property RightEdge As Integer

    ''' <summary>
    ''' Reads out the patterns on the last bar of oDP into oPatternInfo. With no recognizer loaded
    ''' the readout is empty.
    ''' </summary>
    Public Sub AnalyzePatterns(ByVal sProfileName As String, ByVal oDP As INSDP, ByVal oIndiLib As CIndicatorLibBase, ByVal oPatternInfo As CPatternInfo)
        oPatternInfo.SetPatternCollection(New TypePatternInfo() {})
    End Sub

    ''' <summary>
    ''' One slot per record of oDP; a slot stays Nothing where no readout was made.
    ''' </summary>
    Public Sub GetAllPatterns(ByVal oDP As INSDP, ByRef aoPatternsInfo() As CPatternInfo)
        ReDim aoPatternsInfo(oDP.NumRec - 1)
    End Sub

    ''' <summary>
    ''' Keeps only the patterns found on or before record nRec, for a readout shown at an earlier
    ''' bar than the one it was made on.
    ''' </summary>
    Public Sub GetFinalPatterns(ByVal oDP As INSDP, ByVal oPatternInfo As CPatternInfo, ByVal nRec As Integer)
        Dim dBar As Date = oDP.Date(nRec)
        oPatternInfo.SetPatternCollection(Array.FindAll(oPatternInfo.GetPatternCollection(), Function(t) t.dDate <= dBar))
    End Sub
End Class
