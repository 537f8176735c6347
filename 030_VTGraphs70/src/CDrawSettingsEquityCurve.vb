' Holds the display settings of an equity curve, with one colour, one line style and one line
' width per method, kept in three parallel arrays indexed by method number. FromBinary reads the
' base, then a method count, chart zone, periodicity and compression, then one 10-byte record per
' method, and ToBinary writes the same sequence for mnNumMethods methods. The arrays are created
' only in FromBinary, so the indexed properties need a prior load and an index below the array
' length. Unlike the drawing-line settings, periodicity is stored here as an Int32.
Imports VTUtility70
Imports VTBase70
Public Class CDrawSettingsEquityCurve
    Inherits CDrawSettingsBase

    Private Const CURRENT_VERSION As Short = 2

    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public nChartZone As enuPCDChartZone

    ''' <summary>
    ''' The count of valid method entries. The arrays can be longer than this because loading never
    ''' shrinks them.
    ''' </summary>
    Private mnNumMethods As Integer
    Private manColor() As Integer
    Private manLineWidth() As Short
    Private manLineStyle() As enuLineStyle

    Public Sub New()
        ' Adds the 14 bytes written after the base before the method records: count 4, zone 4,
        ' periodicity 4, compression 2.
        mnStructLen = CShort(mnStructLen + 14)
        mnGraphType = enuGraphType.enuGraphTypeEquityCurve
        mnVersion = CURRENT_VERSION
    End Sub

    ''' <summary>
    ''' Picks a per-method default colour: methods 0 to 6 each get their own colour and any other
    ''' index gets black, each value passed through CUtility.ReverseColor.
    ''' </summary>
    Private Function DefaultColor(ByVal nMethod As Integer) As Integer
        Select Case nMethod
            Case 0
                DefaultColor = CUtility.ReverseColor(System.Drawing.Color.Blue.ToArgb)
            Case 1
                DefaultColor = CUtility.ReverseColor(System.Drawing.Color.Fuchsia.ToArgb)
            Case 2
                DefaultColor = CUtility.ReverseColor(System.Drawing.Color.Maroon.ToArgb)
            Case 3
                DefaultColor = CUtility.ReverseColor(System.Drawing.Color.DarkGreen.ToArgb)
            Case 4
                DefaultColor = CUtility.ReverseColor(System.Drawing.Color.Crimson.ToArgb)
            Case 5
                DefaultColor = CUtility.ReverseColor(System.Drawing.Color.Orange.ToArgb)
            Case 6
                DefaultColor = CUtility.ReverseColor(System.Drawing.Color.FromArgb(&HFF80C030).ToArgb)
            Case Else
                DefaultColor = CUtility.ReverseColor(System.Drawing.Color.Black.ToArgb)
        End Select
    End Function

    ''' <summary>
    ''' As the default property, settings(n) reads or writes the colour of method n. Like the other
    ''' two indexed getters, it returns 0 when a filtered exception is logged.
    ''' </summary>
    Default Public Property Color(ByVal nMethod As Integer) As Integer
        Set(ByVal nColor As Integer)
            manColor(nMethod) = nColor
        End Set
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return manColor(nMethod)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Property LineWidth(ByVal nMethod As Integer) As Short
        Set(ByVal nLineWidth As Short)
            manLineWidth(nMethod) = nLineWidth
        End Set
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return manLineWidth(nMethod)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Property LineStyle(ByVal nMethod As Integer) As enuLineStyle
        Set(ByVal nLineStyle As enuLineStyle)
            manLineStyle(nMethod) = nLineStyle
        End Set
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return manLineStyle(nMethod)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        Dim nMethod As Integer
        Dim nNewMethods As Integer

        MyBase.FromBinary(oReader)

        'now get methods defn
        nNewMethods = oReader.ReadInt32
        nChartZone = oReader.ReadInt32
        nPeriodicity = oReader.ReadInt32
        nCompression = oReader.ReadInt16

        ' A negative count is rejected before it is used as a size or as a loop bound.
        If nNewMethods < 0 Then
            Throw New System.IO.InvalidDataException("Invalid method count in equity curve settings.")
        End If
        ' Each method record is 10 bytes (colour 4, style 4, width 2), so a count of 5 needs at
        ' least 50 unread bytes. The check runs only on seekable streams.
        If oReader.BaseStream.CanSeek AndAlso CLng(nNewMethods) * 10L > oReader.BaseStream.Length - oReader.BaseStream.Position Then
            Throw New System.IO.EndOfStreamException("Equity curve settings are shorter than their method count.")
        End If

        ' ReDim without Preserve clears the arrays, and it happens only when the count grows.
        ' Loading 2 methods after 3 keeps length 3, with a stale third entry that mnNumMethods
        ' then excludes.
        If nNewMethods > mnNumMethods Then      'Need Re-Dim
            ReDim manColor(nNewMethods - 1)
            ReDim manLineWidth(nNewMethods - 1)
            ReDim manLineStyle(nNewMethods - 1)
        End If

        For nMethod = 0 To nNewMethods - 1
            manColor(nMethod) = oReader.ReadInt32
            manLineStyle(nMethod) = oReader.ReadInt32
            manLineWidth(nMethod) = oReader.ReadInt16
            If manLineWidth(nMethod) = 0 Then   'Facility in case the built in settings Are corrupted
                manLineWidth(nMethod) = 1
            End If
        Next nMethod

        ' The count is updated only after every record has been read, so an exception in the loop
        ' leaves the previous count in place.
        mnNumMethods = nNewMethods
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        Dim nMethod As Integer

        MyBase.ToBinary(oWriter)

        oWriter.Write(mnNumMethods)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(CInt(nPeriodicity))
        oWriter.Write(nCompression)
        ' Writes exactly mnNumMethods records, so a count of 0 yields only the 14 header bytes
        ' after the base.
        For nMethod = 0 To mnNumMethods - 1
            oWriter.Write(manColor(nMethod))
            oWriter.Write(manLineStyle(nMethod))
            oWriter.Write(manLineWidth(nMethod))
        Next nMethod

    End Sub

    Protected Overrides Sub ConvertSettings()
        mnVersion = CURRENT_VERSION
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return (mnGraphType = enuGraphType.enuGraphTypeEquityCurve)
    End Function

End Class
