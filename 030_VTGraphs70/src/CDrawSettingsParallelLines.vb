''' <summary>
''' Holds the settings of parallel lines as an 18-byte record after the line-base fields: the common
''' periodicity, real-line, padding, tag, zone and compression fields followed by the Single
''' fDistance. FromBinary and ToBinary follow the same order, so fDistance must stay last in both,
''' and ConvertSettings only stamps the current version.
''' </summary>
Friend Class CDrawSettingsParallelLines
    Inherits VTBase70.CDrawSettingsLineBase

    Private Const CURRENT_VERSION As Short = 3

    Friend nPeriod As VTBase70.enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As VTBase70.enuPCDChartZone
    Friend nCompression As Short
    Friend fDistance As Single

    Public Sub New()
        mnStructLen = CShort(mnStructLen + 18)
        mnGraphType = VTBase70.enuGraphType.enuGraphTypeParallelLines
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
        ' fDistance comes last, after compression, and is stored as a 4-byte Single.
        fDistance = oReader.ReadSingle
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(PeriodicityToByte(nPeriod))
        oWriter.Write(nRealLine)
        oWriter.Write(CShort(0))
        oWriter.Write(lTag)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(nCompression)
        oWriter.Write(fDistance)
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = VTBase70.enuGraphType.enuGraphTypeParallelLines
    End Function

    Protected Overrides Sub ConvertSettings()
        mnVersion = CURRENT_VERSION
    End Sub
End Class
