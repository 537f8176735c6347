' Holds the settings of a Fibonacci extension anchored on three points, stored as dX1 to dX3 and
' fY1 to fY3. It derives from CDrawSettingsBase, so it keeps its own colour, line style and width
' after the common periodicity, real-line, tag, zone and compression fields. FromBinary and
' ToBinary share one order, with all three dates written before all three values, and
' ConvertSettings only stamps the current version.
Imports VTBase70

Public Class CDrawSettingsFibonacciExt
    Inherits CDrawSettingsBase

    Private Const CURRENT_VERSION As Short = 3

    Friend nPeriod As enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone
    Friend nCompression As Short
    ''' <summary>
    ''' The colour, style and width take 10 bytes on disk (4, 4, 2), followed by an Int16 pad.
    ''' </summary>
    Friend lColor As Integer
    Friend lLineWidth As Short
    Friend lLineStyle As enuLineStyle
    Friend dX1 As Date
    Friend dX2 As Date
    Friend dX3 As Date
    Friend fY1 As Single
    Friend fY2 As Single
    Friend fY3 As Single

    Public Sub New()
        ' Adds the 62 bytes written after the base.
        mnStructLen = CShort(mnStructLen + 62)
        mnGraphType = enuGraphType.enuGraphTypeFibonacciExt
        mnVersion = CURRENT_VERSION
        lTag = -1
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)

        nPeriod = ByteToPeriodicity(oReader.ReadByte)
        nRealLine = oReader.ReadByte
        oReader.ReadInt16()
        lTag = oReader.ReadInt32
        nChartZone = oReader.ReadInt32
        nCompression = oReader.ReadInt16
        lColor = oReader.ReadInt32
        lLineStyle = oReader.ReadInt32
        lLineWidth = oReader.ReadInt16
        oReader.ReadInt16()
        ' Each date is an 8-byte OLE Automation double, so the three dates take 24 bytes and the
        ' three Singles 12.
        dX1 = Date.FromOADate(oReader.ReadDouble)
        dX2 = Date.FromOADate(oReader.ReadDouble)
        dX3 = Date.FromOADate(oReader.ReadDouble)
        fY1 = oReader.ReadSingle
        fY2 = oReader.ReadSingle
        fY3 = oReader.ReadSingle
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(PeriodicityToByte(nPeriod))
        oWriter.Write(nRealLine)
        oWriter.Write(CShort(0))
        oWriter.Write(lTag)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(nCompression)
        oWriter.Write(lColor)
        oWriter.Write(CInt(lLineStyle))
        oWriter.Write(lLineWidth)
        oWriter.Write(CShort(0))
        oWriter.Write(dX1.ToOADate)
        oWriter.Write(dX2.ToOADate)
        oWriter.Write(dX3.ToOADate)
        oWriter.Write(fY1)
        oWriter.Write(fY2)
        oWriter.Write(fY3)
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return (mnGraphType = enuGraphType.enuGraphTypeFibonacciExt)
    End Function

    Protected Overrides Sub ConvertSettings()
        mnVersion = CURRENT_VERSION
    End Sub
End Class
