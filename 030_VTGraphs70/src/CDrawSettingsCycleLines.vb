''' <summary>
''' Holds the settings of a cycle-lines drawing as a 14-byte record after the line-base fields:
''' periodicity byte, real-line byte, Int16 padding, tag, chart zone and compression. ToBinary
''' mirrors FromBinary field for field, so the read order, the write order and the 14 added in New
''' must stay in step, and ConvertSettings only stamps the current version.
''' </summary>
Class CDrawSettingsCycleLines
    Inherits VTBase70.CDrawSettingsLineBase

    Private Const CURRENT_VERSION As Short = 3

    Friend nPeriod As VTBase70.enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As VTBase70.enuPCDChartZone
    Friend nCompression As Short

    Public Sub New()
        mnStructLen = CShort(mnStructLen + 14)
        mnGraphType = VTBase70.enuGraphType.enuGraphTypeCycleLines
        mnVersion = CURRENT_VERSION
        lTag = -1
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)

        nPeriod = ByteToPeriodicity(oReader.ReadByte)
        nRealLine = oReader.ReadByte
        oReader.ReadInt16()
        lTag = oReader.ReadInt32
        ' The Int32 is converted implicitly to the enum, and ToBinary writes it back through CInt,
        ' so the zone always takes 4 bytes.
        nChartZone = oReader.ReadInt32
        nCompression = oReader.ReadInt16
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(PeriodicityToByte(nPeriod))
        oWriter.Write(nRealLine)
        oWriter.Write(CShort(0))
        oWriter.Write(lTag)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(nCompression)
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = VTBase70.enuGraphType.enuGraphTypeCycleLines
    End Function

    Protected Overrides Sub ConvertSettings()
        mnVersion = CURRENT_VERSION
    End Sub
End Class 'CDrawSettingsCycleLines
