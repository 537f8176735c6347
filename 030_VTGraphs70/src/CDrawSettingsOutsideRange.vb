' Holds the settings of an outside-range drawing: its own colour, style and width, plus two dated
' points and two further values, fYR1 and fYR2. It derives from CDrawSettingsBase, so it carries
' these line attributes itself, and its field order differs from the line-based settings, with
' compression placed directly after the periodicity byte. FromBinary and ToBinary follow one order
' with two Int16 padding slots, and ConvertSettings only stamps the current version.
Imports VTBase70

Friend Class CDrawSettingsOutsideRange
    Inherits CDrawSettingsBase

    Private Const CURRENT_VERSION As Short = 3
    ''' <summary>
    ''' This is the byte count added to mnStructLen for this class's part of the record, so it must
    ''' stay in step with the fields ToBinary writes.
    ''' </summary>
    Private Const LENGTH2 As Short = 60

    Friend nPeriod As enuPeriodicity
    Friend nCompression As Short
    Friend nRealLine As Byte
    Friend nChartZone As enuPCDChartZone
    Friend lTag As Integer
    Friend nColor As Integer
    Friend nStyle As enuLineStyle
    Friend nWidth As Short
    Friend dX1 As Date
    Friend fY1 As Single
    Friend dX2 As Date
    Friend fY2 As Single
    Friend fYR1 As Single
    Friend fYR2 As Single

    Public Sub New()
        mnStructLen = CShort(mnStructLen + LENGTH2)

        mnGraphType = enuGraphType.enuGraphTypeOutsideRange
        lTag = -1
        mnVersion = CURRENT_VERSION
        ' A new object draws solid lines one unit wide until it is loaded.
        nWidth = 1
        nStyle = enuLineStyle.enuLineStyleSolid
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return (mnGraphType = enuGraphType.enuGraphTypeOutsideRange)
    End Function

    Protected Overrides Sub ConvertSettings()
        mnVersion = CURRENT_VERSION
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)

        nPeriod = ByteToPeriodicity(oReader.ReadByte)
        nCompression = oReader.ReadInt16
        nRealLine = oReader.ReadByte
        nChartZone = oReader.ReadInt32
        lTag = oReader.ReadInt32
        oReader.ReadInt16()
        nColor = oReader.ReadInt32
        nStyle = oReader.ReadInt32
        nWidth = oReader.ReadInt16
        oReader.ReadInt16()
        ' Dates travel as OLE Automation doubles through ToOADate and FromOADate, 8 bytes each.
        ' Both dates come before the four Single values.
        dX1 = Date.FromOADate(oReader.ReadDouble)
        dX2 = Date.FromOADate(oReader.ReadDouble)
        fY1 = oReader.ReadSingle
        fY2 = oReader.ReadSingle
        fYR1 = oReader.ReadSingle
        fYR2 = oReader.ReadSingle
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(PeriodicityToByte(nPeriod))
        oWriter.Write(nCompression)
        oWriter.Write(nRealLine)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(lTag)
        oWriter.Write(CShort(0))
        oWriter.Write(nColor)
        oWriter.Write(CInt(nStyle))
        oWriter.Write(nWidth)
        oWriter.Write(CShort(0))
        oWriter.Write(dX1.ToOADate)
        oWriter.Write(dX2.ToOADate)
        oWriter.Write(fY1)
        oWriter.Write(fY2)
        oWriter.Write(fYR1)
        oWriter.Write(fYR2)
    End Sub

End Class
