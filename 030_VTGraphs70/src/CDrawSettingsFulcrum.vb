Imports VTBase70
Imports VTUtility70
''' <summary>
''' Holds the settings of a fulcrum drawing: a midpoint date and price, plus width, color and style
''' for three lines (trading cushion, fulcrum cushion and fulcrum). The settings are stored in
''' binary after the base class's fields. FromBinary and ToBinary must use exactly the same field
''' order and sizes, matching the 48 bytes the constructor adds to mnStructLen. ConvertSettings
''' raises an older record to the current version, and CheckGraphType accepts only the fulcrum graph
''' type.
''' </summary>
Friend Class CDrawSettingsFulcrum
    Inherits CDrawSettingsLineBase

    Private Const VERSION_1 As Short = 1
    ''' <summary>
    ''' New instances carry this version, and ConvertSettings sets every loaded record to it.
    ''' </summary>
    Private Const CURRENT_VERSION As Short = 2

    Friend nRealLine As Byte
    Friend nChartZone As Byte
    Friend lTag As Integer
    Friend nPeriod As enuPeriodicity
    Friend bEnabled As Boolean
    Friend nCompression As Short

    Friend nTradingCushionWidth As Short
    Friend nTradingCushionStyle As enuLineStyle
    Friend nTradingCushionColor As Integer

    Friend nFulcrumCushionWidth As Short
    Friend nFulcrumCushionStyle As enuLineStyle
    Friend nFulcrumCushionColor As Integer

    Friend nFulcrumWidth As Short
    Friend nFulcrumStyle As enuLineStyle
    Friend nFulcrumColor As Integer

    Friend dDateMid As Date
    Friend fPriceMid As Single

    Public Sub New()
        ' Adds 48 bytes: 24 for midpoint, flags and tag, then three 8-byte line records of width
        ' 2, color 4, style 2.
        mnStructLen = CShort(mnStructLen + 48)
        mnGraphType = enuGraphType.enuGraphTypeFulcrum
        lTag = -1
        mnVersion = CURRENT_VERSION

        ' Defaults: all three lines are width 2 and Goldenrod; the cushions are dotted, the
        ' fulcrum solid.
        nTradingCushionWidth = 2
        nFulcrumCushionWidth = 2
        nFulcrumWidth = 2

        nTradingCushionStyle = enuLineStyle.enuLineStyleDot
        ' Colors are kept as the value CUtility.ReverseColor gives for an ARGB color, and are
        ' written as that Int32 unchanged.
        nTradingCushionColor = CUtility.ReverseColor(System.Drawing.Color.Goldenrod.ToArgb)

        nFulcrumCushionStyle = enuLineStyle.enuLineStyleDot
        nFulcrumCushionColor = CUtility.ReverseColor(System.Drawing.Color.Goldenrod.ToArgb)

        nFulcrumStyle = enuLineStyle.enuLineStyleSolid
        nFulcrumColor = CUtility.ReverseColor(System.Drawing.Color.Goldenrod.ToArgb)
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)

        ' This layout differs from the other tools: midpoint first, chart zone as a byte,
        ' periodicity as a raw Int16 without ByteToPeriodicity, styles as Int16.
        dDateMid = Date.FromOADate(oReader.ReadDouble)
        fPriceMid = oReader.ReadSingle
        nRealLine = oReader.ReadByte
        nChartZone = oReader.ReadByte
        lTag = oReader.ReadInt32
        nPeriod = oReader.ReadInt16
        ' Any nonzero Int16 loads as True.
        bEnabled = CBool(oReader.ReadInt16)
        nCompression = oReader.ReadInt16

        ' Each record is width, color, style, not the declaration order.
        nTradingCushionWidth = oReader.ReadInt16
        nTradingCushionColor = oReader.ReadInt32
        nTradingCushionStyle = CType(oReader.ReadInt16, enuLineStyle)

        nFulcrumCushionWidth = oReader.ReadInt16
        nFulcrumCushionColor = oReader.ReadInt32
        nFulcrumCushionStyle = CType(oReader.ReadInt16, enuLineStyle)

        nFulcrumWidth = oReader.ReadInt16
        nFulcrumColor = oReader.ReadInt32
        nFulcrumStyle = CType(oReader.ReadInt16, enuLineStyle)
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(dDateMid.ToOADate)
        oWriter.Write(fPriceMid)
        oWriter.Write(nRealLine)
        oWriter.Write(nChartZone)
        oWriter.Write(lTag)
        oWriter.Write(CShort(nPeriod))
        ' In Visual Basic, CShort(True) is -1, so an enabled tool writes -1 and a disabled one
        ' writes 0.
        oWriter.Write(CShort(bEnabled))
        oWriter.Write(nCompression)

        ' The line records follow in the same width, color, style order that FromBinary reads.
        oWriter.Write(nTradingCushionWidth)
        oWriter.Write(nTradingCushionColor)
        oWriter.Write(CShort(nTradingCushionStyle))

        oWriter.Write(nFulcrumCushionWidth)
        oWriter.Write(nFulcrumCushionColor)
        oWriter.Write(CShort(nFulcrumCushionStyle))

        oWriter.Write(nFulcrumWidth)
        oWriter.Write(nFulcrumColor)
        oWriter.Write(CShort(nFulcrumStyle))
    End Sub

    Protected Overrides Sub ConvertSettings()
        ' Settings loaded as version 1 get compression reset to 0.
        If mnVersion = VERSION_1 Then
            nCompression = 0
        End If
        ' Records of any version, not only version 1, end up marked as CURRENT_VERSION.
        mnVersion = CURRENT_VERSION
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        ' Returns False for any other graph type, including settings built for other tools.
        Return (mnGraphType = enuGraphType.enuGraphTypeFulcrum)
    End Function
End Class
