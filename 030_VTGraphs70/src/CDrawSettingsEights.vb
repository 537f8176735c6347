' Stores the settings of the Eights drawing, which CheckGraphType also accepts for the Fulls graph
' type, as a 44-byte record after the line-base fields. FromBinary and ToBinary share one field
' order, including three Int16 padding slots, and every Boolean is held in an Int16.
' ConvertSettings upgrades older records step by step: a version 1 record first gets alert
' defaults and becomes version 2, and a version 2 record then gets nSubType set to Eights before
' the version is raised to 3.
Imports VTBase70
Friend Class CDrawSettingsEights
    Inherits CDrawSettingsLineBase

    Private Const VERSION_1 As Short = 1
    Private Const VERSION_2 As Short = 2
    Private Const CURRENT_VERSION As Short = 3

    Friend nDivideBy As Short
    Friend bExtendLines As Boolean
    Friend bPriceLabels As Boolean
    Friend fWidth As Single
    Friend nPeriod As enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone
    Friend nCompression As Short
    Friend bAlert As Boolean
    Friend bAlertEnabled As Boolean
    Friend nAlertLine As Short
    Friend bAutoCalcAlert As Boolean
    Friend bAlertAbove As Boolean
    Friend nSubType As Short
    Friend nScaleType As Integer

    Public Sub New()
        mnStructLen = CShort(mnStructLen + 44)
        mnGraphType = enuGraphType.enuGraphTypeEights
        lTag = -1
        nDivideBy = 8
        fWidth = 0.0!
        bExtendLines = False
        bPriceLabels = True
        nScaleType = 11
        mnVersion = CURRENT_VERSION
        'For new versions Of Eights the following apply Default
        fWidth = 14.0!
        nAlertLine = 0
        bAlertEnabled = True
        bAutoCalcAlert = True
        ' nSubType is an Int16 that holds an enuGraphType value, so one settings class can name
        ' either Eights or Fulls.
        nSubType = enuGraphType.enuGraphTypeEights
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)

        nDivideBy = oReader.ReadInt16
        ' Each Int16 flag reads as True when nonzero, which matches the -1 that CShort(True)
        ' writes in ToBinary.
        bExtendLines = CBool(oReader.ReadInt16)
        bPriceLabels = CBool(oReader.ReadInt16)
        oReader.ReadInt16()
        fWidth = oReader.ReadSingle
        nPeriod = ByteToPeriodicity(oReader.ReadByte)
        nRealLine = oReader.ReadByte
        oReader.ReadInt16()
        lTag = oReader.ReadInt32
        nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
        nCompression = oReader.ReadInt16
        bAlert = CBool(oReader.ReadInt16)
        bAlertEnabled = CBool(oReader.ReadInt16)
        nAlertLine = oReader.ReadInt16
        bAutoCalcAlert = CBool(oReader.ReadInt16)
        bAlertAbove = CBool(oReader.ReadInt16)
        nSubType = oReader.ReadInt16
        oReader.ReadInt16()
        nScaleType = CInt(oReader.ReadInt32)
        If nSubType = 0 Then                                       ' Default to full eights
            nSubType = enuGraphType.enuGraphTypeEights
        End If
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        MyBase.ToBinary(oWriter)

        oWriter.Write(nDivideBy)
        oWriter.Write(CShort(bExtendLines))
        oWriter.Write(CShort(bPriceLabels))
        oWriter.Write(CShort(0))
        oWriter.Write(fWidth)
        oWriter.Write(PeriodicityToByte(nPeriod))
        oWriter.Write(nRealLine)
        oWriter.Write(CShort(0))
        oWriter.Write(lTag)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(nCompression)
        oWriter.Write(CShort(bAlert))
        oWriter.Write(CShort(bAlertEnabled))
        oWriter.Write(nAlertLine)
        oWriter.Write(CShort(bAutoCalcAlert))
        oWriter.Write(CShort(bAlertAbove))
        oWriter.Write(nSubType)
        oWriter.Write(CShort(0))
        oWriter.Write(nScaleType)
    End Sub

    Protected Overrides Sub ConvertSettings()
        ' This block moves version 1 to VERSION_2, so the next block also runs for it: a version 1
        ' record ends up with both the alert defaults and nSubType set to Eights.
        If mnVersion = VERSION_1 Then
            nCompression = 0
            bAlert = False
            bAlertEnabled = True
            nAlertLine = 0
            bAutoCalcAlert = True
            bAlertAbove = False
            mnVersion = VERSION_2
        End If
        If mnVersion = VERSION_2 Then           'The default nSubType for Fulls Is Eights i.e. Fulls were all plotted As eights
            nSubType = enuGraphType.enuGraphTypeEights
        End If
        mnVersion = CURRENT_VERSION
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        ' Either graph type passes, so the same settings object can describe both Eights and
        ' Fulls.
        Return (mnGraphType = enuGraphType.enuGraphTypeEights) Or (mnGraphType = enuGraphType.enuGraphTypeFulls)
    End Function

End Class 'CDrawSettingsEights
