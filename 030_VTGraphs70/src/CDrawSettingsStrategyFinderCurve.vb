' Holds the stored drawing settings for a strategy finder curve: a chart zone, periodicity and
' compression, plus a colour, line style and line width for each of 20 strategy slots. The
' constructor sizes the three parallel arrays and fills in default colours and widths. The indexed
' properties expose one slot at a time. FromBinary and ToBinary move the same fields through a
' binary stream in one fixed order. The byte count the constructor adds to mnStructLen must match
' what those two methods read and write, so any field change touches all three places.
Imports System.Runtime.InteropServices

Imports VTBase70

' <summary>
' Class for drawing definition of strategy finder curve
' </summary>
Public Class CDrawSettingsStrategyFinderCurve
  Inherits CDrawSettingsBase
  ''' <summary>
  ''' ConvertSettings only stamps this value, so no fields are adjusted when older stored data is
  ''' loaded.
  ''' </summary>
  Private Const CURRENT_VERSION As Short = 2S

  Public nPeriodicity As VTBase70.enuPeriodicity
  Public nCompression As Short
  Public nChartZone As VTBase70.enuPCDChartZone

  ''' <summary>
  ''' These are parallel arrays indexed by strategy number from 0 to mnNumStrategies - 1, and entry
  ''' n of each array describes the same curve.
  ''' </summary>
  Private manColor() As Int32
  Private manLineWidth() As Short
  Private manLineStyle() As VTBase70.enuLineStyle
  Private mnNumStrategies As Int32

  ''' <summary>
  ''' One entry for each of the default colours.
  ''' </summary>
  Private Const NUM_STRATEGIES As Int32 = 20

  Public Sub New()
    Dim nI As Int32
    ' Adds 10 bytes (zone 4, periodicity 4, compression 2) and 10 for each strategy.
    mnNumStrategies = NUM_STRATEGIES
    ' With 20 strategies this adds 210 bytes to the length inherited from the base class, and it
    ' has to change whenever NUM_STRATEGIES or the per-strategy fields change.
    mnStructLen = CShort(mnStructLen + 10 + 10 * mnNumStrategies)
    mnGraphType = VTBase70.enuGraphType.enuGraphTypeStrategyFinderCurve
    mnVersion = CURRENT_VERSION
    ' The loop below sets no line styles, so every slot starts at the zero value of enuLineStyle.
    ReDim manColor(mnNumStrategies - 1)
    ReDim manLineWidth(mnNumStrategies - 1)
    ReDim manLineStyle(mnNumStrategies - 1)
    For nI = 0 To mnNumStrategies - 1
      manColor(nI) = DefaultColor(nI)
      manLineWidth(nI) = 1
    Next
  End Sub

  ''' <summary>
  ''' Gives each slot a fixed, distinct colour, passed through CUtility.ReverseColor so it has the
  ''' same form the Color property hands out and the stream stores. Any index above 19 falls back to
  ''' black, although the arrays only hold 20 slots.
  ''' </summary>
  Private Function DefaultColor(nStrategy As Int32) As Int32
    Select Case nStrategy
      Case 0
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Blue.ToArgb)
      Case 1
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Fuchsia.ToArgb)
      Case 2
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Maroon.ToArgb)
      Case 3
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.DarkGreen.ToArgb)
      Case 4
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Crimson.ToArgb)
      Case 5
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Orange.ToArgb)
      Case 6
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.BlueViolet.ToArgb)
      Case 7
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Red.ToArgb)
      Case 8
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Brown.ToArgb)
      Case 9
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Goldenrod.ToArgb)
      Case 10
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Tomato.ToArgb)
      Case 11
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.DarkSeaGreen.ToArgb)
      Case 12
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Aqua.ToArgb)
      Case 13
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.DarkSlateGray.ToArgb)
      Case 14
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.CornflowerBlue.ToArgb)
      Case 15
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Firebrick.ToArgb)
      Case 16
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Salmon.ToArgb)
      Case 17
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Olive.ToArgb)
      Case 18
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Orchid.ToArgb)
      Case 19
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.PeachPuff.ToArgb)
      Case Else
        Return VTUtility70.CUtility.ReverseColor(Drawing.Color.Black.ToArgb)
    End Select
  End Function

  ''' <summary>
  ''' This is a Default property, so an instance can be indexed directly by strategy number to get
  ''' or set that slot's colour. The getter wraps the array read in the modOTError exception filter
  ''' and logging, while the setter writes straight to the array.
  ''' </summary>
  Default Public Property Color(nStrategy As Int32) As Int32
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        Color = manColor(nStrategy)
      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
    Set(value As Int32)
      manColor(nStrategy) = value
    End Set
  End Property

  ''' <summary>
  ''' The setter stores whatever width it is given, including 0, whereas FromBinary turns a stored 0
  ''' into 1.
  ''' </summary>
  Public Property LineWidth(nStrategy As Int32) As Short
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        LineWidth = manLineWidth(nStrategy)
      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
    Set(nLineWidth As Short)
      manLineWidth(nStrategy) = nLineWidth
    End Set
  End Property

  Public Property LineStyle(nStrategy As Int32) As VTBase70.enuLineStyle
    Get
      Dim sNativeInfo As String = String.Empty
      Try
        LineStyle = manLineStyle(nStrategy)
      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try
    End Get
    Set(nLineStyle As VTBase70.enuLineStyle)
      manLineStyle(nStrategy) = nLineStyle
    End Set
  End Property

  ' <summary>
  ' Populate member variables from the stream
  ' </summary>
  Protected Overrides Sub FromBinary(ByVal oReader As IO.BinaryReader)
    Dim nI As Int32
    MyBase.FromBinary(oReader)
    nChartZone = CType(oReader.ReadInt32, VTBase70.enuPCDChartZone)
    nPeriodicity = CType(oReader.ReadInt32, VTBase70.enuPeriodicity)
    nCompression = oReader.ReadInt16
    ' For each slot the stream holds the colour, then the style, then the width, which differs
    ' from the order of the properties, and ToBinary must keep exactly this sequence.
    For nI = 0 To mnNumStrategies - 1
      manColor(nI) = oReader.ReadInt32
      manLineStyle(nI) = CType(oReader.ReadInt32, VTBase70.enuLineStyle)
      manLineWidth(nI) = oReader.ReadInt16
      ' A zero width read from the stream becomes 1, the same default the constructor uses, so no
      ' slot loads with width 0.
      If manLineWidth(nI) = 0 Then
        manLineWidth(nI) = 1
      End If
    Next
  End Sub

  ' <summary>
  ' Convert the contents of member variables to the binary stream
  ' </summary>
  Protected Overrides Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Dim nI As Int32
    MyBase.ToBinary(oWriter)
    oWriter.Write(CInt(nChartZone))
    oWriter.Write(CInt(nPeriodicity))
    oWriter.Write(nCompression)
    For nI = 0 To mnNumStrategies - 1
      oWriter.Write(manColor(nI))
      oWriter.Write(CInt(manLineStyle(nI)))
      oWriter.Write(manLineWidth(nI))
    Next
  End Sub

  ' <summary>
  ' Pass if nothing to convert
  ' </summary>
  Protected Overrides Sub ConvertSettings()
    mnVersion = CURRENT_VERSION
  End Sub

  ' <summary>
  ' Check that the graph type is the correct one of the ones 
  ' valid for this class
  ' </summary>
  Protected Overrides Function CheckGraphType() As Boolean
    Return mnGraphType = VTBase70.enuGraphType.enuGraphTypeStrategyFinderCurve
  End Function

End Class
