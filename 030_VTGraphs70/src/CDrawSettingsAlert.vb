''' <summary>
''' Holds the settings of an alert line as a binary record that follows the CDrawSettingsLineBase
''' fields. FromBinary and ToBinary handle the same fields in the same order, with unused Int16
''' slots as padding, so the two must change together with the size added in New. ConvertSettings
''' raises a version 1 record to version 2 by clearing nCompression.
''' </summary>
Friend Class CDrawSettingsAlert
    Inherits VTBase70.CDrawSettingsLineBase

    Private Const VERSION_1 As Short = 1
    Private Const CURRENT_VERSION As Short = 2

    Friend nPeriod As VTBase70.enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend bEnabled As Boolean
    Friend nChartZone As VTBase70.enuPCDChartZone
    Friend nCompression As Short

    Public Sub New()
        mnStructLen = CShort(mnStructLen + 20)
        mnGraphType = VTBase70.enuGraphType.enuGraphTypeAlert
        lTag = -1
        mnVersion = CURRENT_VERSION
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)
        nPeriod = ByteToPeriodicity(oReader.ReadByte)
        nRealLine = oReader.ReadByte
        oReader.ReadInt16()
        lTag = oReader.ReadInt32
        ' A Boolean travels as an Int16: CShort(True) writes -1, and any nonzero value reads back
        ' as True.
        bEnabled = CBool(oReader.ReadInt16)
        oReader.ReadInt16()
        nChartZone = oReader.ReadInt32
        nCompression = oReader.ReadInt16
        oReader.ReadInt16()
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)
        oWriter.Write(PeriodicityToByte(nPeriod))
        oWriter.Write(nRealLine)
        oWriter.Write(CShort(0))
        oWriter.Write(lTag)
        oWriter.Write(CShort(bEnabled))
        oWriter.Write(CShort(0))
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(nCompression)
        oWriter.Write(CShort(0))
    End Sub

    Protected Overrides Sub ConvertSettings()
        If mnVersion = VERSION_1 Then
            nCompression = 0
        End If
        mnVersion = CURRENT_VERSION
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        Return mnGraphType = VTBase70.enuGraphType.enuGraphTypeAlert
    End Function

End Class
