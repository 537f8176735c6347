' Keeps the settings of an arrow drawing as a 14-byte record after the CDrawSettingsLineBase
' fields: periodicity byte, real-line byte, Int16 padding, tag, chart zone and compression.
' ToBinary writes exactly what FromBinary reads, in the same order, so a change to one needs the
' same change to the other and to the length added in New.
Imports VTBase70

Class CDrawSettingsArrow
    Inherits CDrawSettingsLineBase

    Private Const CURRENT_VERSION As Short = 3

    Friend nPeriod As enuPeriodicity
    Friend nCompression As Short
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone

    Public Sub New()
        mnStructLen = mnStructLen + 14
        mnGraphType = enuGraphType.enuGraphTypeArrow
        mnVersion = CURRENT_VERSION
        ' The tag starts at -1 rather than 0 and is round-tripped unchanged as an Int32.
        lTag = -1
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)

        nPeriod = ByteToPeriodicity(oReader.ReadByte)
        nRealLine = oReader.ReadByte
        oReader.ReadInt16()
        lTag = oReader.ReadInt32
        nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
        nCompression = oReader.ReadInt16
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(PeriodicityToByte(nPeriod))
        oWriter.Write(nRealLine)
        oWriter.Write(CShort(0))
        oWriter.Write(lTag)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(nCompression)
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = enuGraphType.enuGraphTypeArrow
    End Function

    ''' <summary>
    ''' Stamps the current version and changes no field.
    ''' </summary>
    Protected Overrides Sub ConvertSettings()
        mnVersion = CURRENT_VERSION
    End Sub
End Class
