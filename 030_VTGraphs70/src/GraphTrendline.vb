' Defines the stored settings for several chart drawing tools, each extending a settings base
' class with its own fields. Every class follows the same pattern. The constructor adds the byte
' count of its fields to mnStructLen and sets the graph type, the version and a tag of -1.
' ToBinary writes the base data and then its own fields, and FromBinary reads them back in exactly
' that order. ConvertSettings raises an older stored version to the current one, and
' CheckGraphType says which graph types the class accepts. Stored records load correctly only
' while the constructor byte count, the writer order and the reader order stay in step.
Imports System.IO
Imports System.Runtime.InteropServices

Imports VTBase70
Imports VTUtility70


''' <summary>
''' Trendline line drawing definition
''' </summary>
Class CDrawSettingsTrendline
	Inherits CDrawSettingsLineBase
	Private Const VERSION_1 As Short = 1S
	Private Const VERSION_2 As Short = 2S
	Private Const CURRENT_VERSION As Short = 3S
	Friend nRealLine As Byte
	Friend nChartZone As Byte
	Friend lTag As Integer
	Friend bAlert As Boolean
	Friend nPeriod As enuPeriodicity
	Friend bEnabled As Boolean
	Friend nCompression As Short
	Friend sTemplate As String
	''' <summary>
	''' This is 16 bytes of fixed fields plus 1, the size of the length prefix BinaryWriter writes
	''' for the empty template the constructor sets.
	''' </summary>
	Private Const LENGTH2 As Integer = 17
	Sub New()
		mnStructLen += LENGTH2
		mnGraphType = enuGraphType.enuGraphTypeLine
		bAlert = False
		lTag = -1
		mnVersion = CURRENT_VERSION
		sTemplate = ""
		' Registers VERSION_2 against the current total minus one, since version 2 data carries no
		' template.
		mcolVersionAndLength.Add(VERSION_2, mnStructLen - 1)
	End Sub
	Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
		MyBase.FromBinary(oReader)
		' Adds 36 to the running read count in nLenRead before this class's own fields are
		' counted.
		nLenRead += 36
		nRealLine = oReader.ReadByte
		nChartZone = oReader.ReadByte
		' Skips the reserved Int16 that ToBinary writes as zero.
		oReader.ReadInt16()
		lTag = oReader.ReadInt32
		' Booleans are stored as Int16. ToBinary writes CShort(True), which is -1, and any nonzero
		' value reads back as True.
		bAlert = (oReader.ReadInt16 <> 0)
		nPeriod = CType(oReader.ReadInt16, enuPeriodicity)
		bEnabled = (oReader.ReadInt16 <> 0)
		nCompression = oReader.ReadInt16
		' The fixed fields just read total 16 bytes: 1 + 1 + 2 + 4 + 2 + 2 + 2 + 2.
		nLenRead += 16
		If nLenRead > mnStructLen Then
		End If
		' The template is read only while nLenRead is still below mnStructLen. When the two are
		' equal, no string is read and sTemplate keeps its current value, which is "" from the
		' constructor.
		If nLenRead < mnStructLen Then
			sTemplate = oReader.ReadString
		End If
	End Sub
	''' <summary>
	''' Writes the fields in the order FromBinary reads them; the template goes last.
	''' </summary>
	Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
		MyBase.ToBinary(oWriter)
		oWriter.Write(nRealLine)
		oWriter.Write(nChartZone)
		' Reserved
		oWriter.Write(CShort(0))
		oWriter.Write(lTag)
		oWriter.Write(CShort(bAlert))
		oWriter.Write(CShort(nPeriod))
		oWriter.Write(CShort(bEnabled))
		oWriter.Write(nCompression)
		oWriter.Write(sTemplate)
	End Sub
	''' <summary>
	''' Each check matches one older version: version 1 data gets compression 0 and version 2 data
	''' gets an empty template, and the version is then stamped as 3.
	''' </summary>
	Protected Overrides Sub ConvertSettings()
		If mnVersion = VERSION_1 Then
			nCompression = 0
		End If
		If mnVersion = VERSION_2 Then
			sTemplate = ""
		End If
		mnVersion = CURRENT_VERSION
	End Sub
	Protected Overrides Function CheckGraphType() As Boolean
		' Trend line settings also cover the three Gann line graph types.
		Return (mnGraphType = enuGraphType.enuGraphTypeLine Or mnGraphType = enuGraphType.enuGraphTypeGannLine2 Or mnGraphType = enuGraphType.enuGraphTypeGannLine4 Or mnGraphType = enuGraphType.enuGraphTypeGannLine8)
	End Function
	''' <summary>
	''' Subtracts one and adds the template's character count. A 5-character template raises
	''' mnStructLen by 4, and an empty one lowers it by 1.
	''' </summary>
	Friend Sub UpdateStructLen()
		mnStructLen = CShort(mnStructLen - 1 + sTemplate.Length)
	End Sub
End Class

Class CDrawSettingsSignal
	Inherits CDrawSettingsBase
	Private Const VERSION_1 As Short = 1S
	Private Const CURRENT_VERSION As Short = 2S
	Friend nSignal As enuSignals
	Friend dX1 As Date
	Friend fY1 As Single
	Friend fWidth As Single
	Friend nPeriod As enuPeriodicity
	Friend bNoClip As Boolean
	Friend lTag As Integer
	Friend nChartZone As enuPCDChartZone
	Friend nCompression As Short
	Sub New()
		' The 34 bytes are an Int32 signal, a Double date, two Singles, two Int16 values, two
		' Int32 values and an Int16 compression, matching ToBinary.
		mnStructLen += 34
		mnGraphType = enuGraphType.enuGraphTypeSignal
		lTag = -1
		mnVersion = CURRENT_VERSION
		fWidth = 1.0!
		bNoClip = False
	End Sub
	Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
		MyBase.FromBinary(oReader)
		nSignal = CType(oReader.ReadInt32, enuSignals)
		' Dates are stored as OLE Automation doubles, written with ToOADate and read back with
		' FromOADate.
		dX1 = Date.FromOADate(oReader.ReadDouble)
		fY1 = oReader.ReadSingle
		fWidth = oReader.ReadSingle
		nPeriod = CType(oReader.ReadInt16, enuPeriodicity)
		' The flag is stored as Int16: CShort(True) writes -1, and any nonzero value reads back as
		' True.
		bNoClip = (oReader.ReadInt16 <> 0)
		lTag = oReader.ReadInt32
		nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
		nCompression = oReader.ReadInt16
	End Sub
	Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
		MyBase.ToBinary(oWriter)
		oWriter.Write(CInt(nSignal))
		oWriter.Write(dX1.ToOADate)
		oWriter.Write(fY1)
		oWriter.Write(fWidth)
		oWriter.Write(CShort(nPeriod))
		oWriter.Write(CShort(bNoClip))
		oWriter.Write(lTag)
		oWriter.Write(CInt(nChartZone))
		oWriter.Write(nCompression)
	End Sub
	Protected Overrides Sub ConvertSettings()
		' Version 1 data has its compression reset to 0 before the version is raised to 2.
		If mnVersion = VERSION_1 Then
			nCompression = 0
		End If
		mnVersion = CURRENT_VERSION
	End Sub
	Protected Overrides Function CheckGraphType() As Boolean
		Return mnGraphType = enuGraphType.enuGraphTypeSignal
	End Function
End Class

''' <summary>
''' Class for pitchfork drawing
''' </summary>
Public Class CDrawSettingsPitchfork
	Inherits CDrawSettingsBase
	Private Const CURRENT_VERSION As Short = 3S
	Friend nPeriod As enuPeriodicity
	Friend nCompression As Short
	Friend nRealLine As Byte
	Friend nChartZone As enuPCDChartZone
	Friend lTag As Integer
	Friend dCenterX As Date
	Friend fCenterY As Single
	Friend dHighX As Date
	Friend fHighY As Single
	Friend dLowX As Date
	Friend fLowY As Single
	Friend nColor As Integer
	Friend nStyle As enuLineStyle
	Friend nWidth As Short
	''' <summary>
	''' The 62 bytes are periodicity 1, compression 2, real-line byte 1, zone 4, reserved 2, tag 4,
	''' three dates 24, three Singles 12, reserved 2, colour 4, style 4 and width 2.
	''' </summary>
	Private Const LENGTH2 As Integer = 62
	Sub New()
		mnStructLen += LENGTH2
		mnGraphType = enuGraphType.enuGraphTypePitchfork
		mnVersion = CURRENT_VERSION
		lTag = -1
	End Sub
	Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
		MyBase.FromBinary(oReader)
		' Periodicity is stored as a single byte, converted here with ByteToPeriodicity and in
		' ToBinary with PeriodicityToByte.
		nPeriod = ByteToPeriodicity(oReader.ReadByte)
		nCompression = oReader.ReadInt16
		nRealLine = oReader.ReadByte
		nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
		' Reserved
		oReader.ReadInt16()
		lTag = oReader.ReadInt32
		' All three X dates come before the three Y values in the stream rather than point by
		' point, and ToBinary uses the same grouping.
		dCenterX = Date.FromOADate(oReader.ReadDouble)
		dHighX = Date.FromOADate(oReader.ReadDouble)
		dLowX = Date.FromOADate(oReader.ReadDouble)
		fCenterY = oReader.ReadSingle
		fHighY = oReader.ReadSingle
		fLowY = oReader.ReadSingle
		' Reserved
		oReader.ReadInt16()
		nColor = oReader.ReadInt32
		nStyle = CType(oReader.ReadInt32, enuLineStyle)
		nWidth = oReader.ReadInt16
	End Sub
	Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
		MyBase.ToBinary(oWriter)
		oWriter.Write(PeriodicityToByte(nPeriod))
		oWriter.Write(nCompression)
		oWriter.Write(nRealLine)
		oWriter.Write(CInt(nChartZone))
		' Reserved
		oWriter.Write(CShort(0))
		oWriter.Write(lTag)
		oWriter.Write(dCenterX.ToOADate)
		oWriter.Write(dHighX.ToOADate)
		oWriter.Write(dLowX.ToOADate)
		oWriter.Write(fCenterY)
		oWriter.Write(fHighY)
		oWriter.Write(fLowY)
		' Reserved
		oWriter.Write(CShort(0))
		oWriter.Write(nColor)
		oWriter.Write(CInt(nStyle))
		oWriter.Write(nWidth)
	End Sub
	Protected Overrides Sub ConvertSettings()
		mnVersion = CURRENT_VERSION
	End Sub
	Protected Overrides Function CheckGraphType() As Boolean
		Return mnGraphType = enuGraphType.enuGraphTypePitchfork
	End Function
End Class

''' <summary>
''' Class for rectangle drawing
''' </summary>
Public Class CDrawSettingsRectangle
	Inherits CDrawSettingsLineBase
	Private Const CURRENT_VERSION As Short = 3S
	Friend nPeriod As enuPeriodicity
	Friend nRealLine As Byte
	Friend lTag As Integer
	Friend nChartZone As enuPCDChartZone
	Friend nCompression As Short
	''' <summary>
	''' This flag is not part of the stream. It lives only on this instance and changes what
	''' CheckGraphType accepts.
	''' </summary>
	Private mbInRange As Boolean
	Sub New()
		' The 14 bytes are a periodicity byte, a real-line byte, a reserved Int16, an Int32 tag,
		' an Int32 zone and an Int16 compression.
		mnStructLen += 14
		mnGraphType = enuGraphType.enuGraphTypeRectangle
		mnVersion = CURRENT_VERSION
		lTag = -1
	End Sub
	Public Property InRange() As Boolean
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				InRange = mbInRange
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(ByVal value As Boolean)
			' Setting True switches the graph type to inside-range. Setting False leaves the graph
			' type as it is, so it does not go back to rectangle.
			mbInRange = value
			If mbInRange Then
				mnGraphType = enuGraphType.enuGraphTypeInsideRange
			End If
		End Set
	End Property
	Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
		MyBase.FromBinary(oReader)
		nPeriod = ByteToPeriodicity(oReader.ReadByte)
		nRealLine = oReader.ReadByte
		' Reserved
		oReader.ReadInt16()
		lTag = oReader.ReadInt32
		nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
		nCompression = oReader.ReadInt16
	End Sub
	Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
		MyBase.ToBinary(oWriter)
		oWriter.Write(PeriodicityToByte(nPeriod))
		oWriter.Write(nRealLine)
		' Reserved
		oWriter.Write(CShort(0))
		oWriter.Write(lTag)
		oWriter.Write(CInt(nChartZone))
		oWriter.Write(nCompression)
	End Sub
	Protected Overrides Function CheckGraphType() As Boolean
		' While InRange is set, only the inside-range type passes, and a plain rectangle type is
		' rejected.
		If mbInRange Then
			Return mnGraphType = enuGraphType.enuGraphTypeInsideRange
		End If
		Return mnGraphType = enuGraphType.enuGraphTypeRectangle
	End Function
	Protected Overrides Sub ConvertSettings()
		mnVersion = CURRENT_VERSION
	End Sub
End Class

''' <summary>
''' Class for target drawing
''' </summary>
Public Class CDrawSettingsTarget
	Inherits CDrawSettingsLineBase
   Private Const CURRENT_VERSION As Short = 3S
   Friend nPeriod As enuPeriodicity
   Friend nRealLine As Byte
   Friend lTag As Integer
   Friend nChartZone As enuPCDChartZone
   Friend nCompression As Short
   Sub New()
     ' Uses the same 14-byte layout as the rectangle settings, without the inside-range switch.
     mnStructLen += 14
     mnGraphType = enuGraphType.enuGraphTypeTarget
     mnVersion = CURRENT_VERSION
     lTag = -1
   End Sub

   Protected Overrides Sub FromBinary(oReader As BinaryReader)
     MyBase.FromBinary(oReader)
     nPeriod = ByteToPeriodicity(oReader.ReadByte)
     nRealLine = oReader.ReadByte
     ' Reserved
     oReader.ReadInt16()
     lTag = oReader.ReadInt32
     nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
     nCompression = oReader.ReadInt16
   End Sub

   Protected Overrides Sub ToBinary(oWriter As BinaryWriter)
     MyBase.ToBinary(oWriter)
     oWriter.Write(PeriodicityToByte(nPeriod))
     oWriter.Write(nRealLine)
     ' Reserved
     oWriter.Write(CShort(0))
     oWriter.Write(lTag)
     oWriter.Write(CInt(nChartZone))
     oWriter.Write(nCompression)
   End Sub

   Protected Overrides Function CheckGraphType() As Boolean
     Return mnGraphType = enuGraphType.enuGraphTypeTarget
   End Function
   Protected Overrides Sub ConvertSettings()
     mnVersion = CURRENT_VERSION
   End Sub

 End Class

''' <summary>
''' Class for regression channel drawing
''' </summary>
Friend Class CDrawSettingsRegressionChannel
	Inherits CDrawSettingsLineBase
	Private Const CURRENT_VERSION As Short = 3S
	Friend nPeriod As enuPeriodicity
	Friend nRealLine As Byte
	Friend lTag As Integer
	Friend nChartZone As enuPCDChartZone
	Friend nCompression As Short
	Friend bExtendLeft As Boolean
	Friend bExtendRight As Boolean
	Sub New()
		' This is the 14-byte rectangle layout plus one byte for each of the two extend flags.
		mnStructLen += 16S
		mnGraphType = enuGraphType.enuGraphTypeRegressionChannel
		mnVersion = CURRENT_VERSION
		lTag = -1
	End Sub
	Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
		MyBase.FromBinary(oReader)
		nPeriod = ByteToPeriodicity(oReader.ReadByte)
		nRealLine = oReader.ReadByte
		' Reserved
		oReader.ReadInt16()
		lTag = oReader.ReadInt32
		nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
		nCompression = oReader.ReadInt16
		' Unlike the Int16 flags elsewhere in this file, these two are read as single-byte
		' booleans, as BinaryWriter writes them.
		bExtendLeft = oReader.ReadBoolean
		bExtendRight = oReader.ReadBoolean
	End Sub
	Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
		MyBase.ToBinary(oWriter)
		oWriter.Write(PeriodicityToByte(nPeriod))
		oWriter.Write(nRealLine)
		' Reserved
		oWriter.Write(CShort(0))
		oWriter.Write(lTag)
		oWriter.Write(CInt(nChartZone))
		oWriter.Write(nCompression)
		oWriter.Write(bExtendLeft)
		oWriter.Write(bExtendRight)
	End Sub
	Protected Overrides Function CheckGraphType() As Boolean
		Return mnGraphType = enuGraphType.enuGraphTypeRegressionChannel
	End Function
	Protected Overrides Sub ConvertSettings()
		mnVersion = CURRENT_VERSION
	End Sub
End Class

''' <summary>
''' Class for reward risk drawing
''' </summary>
Friend Class CDrawSettingsRewardRisk
	Inherits CDrawSettingsLineBase
	Private Const CURRENT_VERSION As Short = 1S
	Friend bExtendLines As Boolean
	Friend bPriceLabels As Boolean
	Friend fWidth As Single
	Friend nPeriod As enuPeriodicity
	Friend nRealLine As Byte
	Friend lTag As Integer
	Friend nChartZone As enuPCDChartZone
	Friend nCompression As Short
	Friend nDecimals As Short
	Friend fRatio As Single
	Friend nScaleType As Integer
	Sub New()
		' The 32 bytes are two Int16 flags, a Single width, an Int16 period, an Int16 real line,
		' an Int32 tag, an Int32 zone, Int16 compression and decimals, a Single ratio and an Int32
		' scale type.
		mnStructLen += 32S
		mnGraphType = enuGraphType.enuGraphTypeRewardRisk
		lTag = -1
		bExtendLines = False
		bPriceLabels = True
		nScaleType = 11
		mnVersion = CURRENT_VERSION
		fWidth = 14.0!
		fRatio = 3.0!
	End Sub
	Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
		MyBase.FromBinary(oReader)
		bExtendLines = (oReader.ReadInt16 <> 0)
		bPriceLabels = (oReader.ReadInt16 <> 0)
		fWidth = oReader.ReadSingle
		nPeriod = CType(oReader.ReadInt16, enuPeriodicity)
		' The real-line byte is stored as Int16, and CByte throws an OverflowException if the
		' stored value lies outside 0 to 255.
		nRealLine = CByte(oReader.ReadInt16)
		lTag = oReader.ReadInt32
		nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
		nCompression = oReader.ReadInt16
		nDecimals = oReader.ReadInt16
		fRatio = oReader.ReadSingle
		nScaleType = oReader.ReadInt32
	End Sub
	Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
		MyBase.ToBinary(oWriter)
		oWriter.Write(CShort(bExtendLines))
		oWriter.Write(CShort(bPriceLabels))
		oWriter.Write(fWidth)
		oWriter.Write(CShort(nPeriod))
		oWriter.Write(CShort(nRealLine))
		oWriter.Write(lTag)
		oWriter.Write(CInt(nChartZone))
		oWriter.Write(nCompression)
		oWriter.Write(nDecimals)
		oWriter.Write(fRatio)
		oWriter.Write(nScaleType)
	End Sub
	''' <summary>
	''' CURRENT_VERSION is 1 here, so stamping it is the only step.
	''' </summary>
	Protected Overrides Sub ConvertSettings()
		mnVersion = CURRENT_VERSION
	End Sub
	Protected Overrides Function CheckGraphType() As Boolean
		Return mnGraphType = enuGraphType.enuGraphTypeRewardRisk
	End Function
End Class

''' <summary>
''' Class for tirone level drawing
''' </summary>
Friend Class CDrawSettingsTironeLevels
	Inherits CDrawSettingsLineBase
	Private Const CURRENT_VERSION As Short = 3S
	Friend nPeriod As enuPeriodicity
	Friend nRealLine As Byte
	Friend lTag As Integer
	Friend nChartZone As enuPCDChartZone
	Friend nCompression As Short
	Sub New()
		' Uses the same 14-byte layout as the rectangle and target settings.
		mnStructLen += 14
		mnGraphType = enuGraphType.enuGraphTypeTironeLevels
		mnVersion = CURRENT_VERSION
		lTag = -1
	End Sub
	Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
		MyBase.FromBinary(oReader)
		nPeriod = ByteToPeriodicity(oReader.ReadByte)
		nRealLine = oReader.ReadByte
		' Reserved
		oReader.ReadInt16()
		lTag = oReader.ReadInt32
		nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
		nCompression = oReader.ReadInt16
	End Sub
	Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
		MyBase.ToBinary(oWriter)
		oWriter.Write(PeriodicityToByte(nPeriod))
		oWriter.Write(nRealLine)
		' Reserved
		oWriter.Write(CShort(0))
		oWriter.Write(lTag)
     oWriter.Write(CInt(nChartZone))
     oWriter.Write(nCompression)
	End Sub
	Protected Overrides Function CheckGraphType() As Boolean
		Return mnGraphType = enuGraphType.enuGraphTypeTironeLevels
	End Function
	Protected Overrides Sub ConvertSettings()
		mnVersion = CURRENT_VERSION
	End Sub
End Class

''' <summary>
''' Class for V line drawing
''' </summary>
Friend Class CDrawSettingsVLine
	Inherits CDrawSettingsLineBase
	Private Const CURRENT_VERSION As Short = 3S
	Friend nPeriod As enuPeriodicity
	Friend nRealLine As Byte
	Friend lTag As Integer
	Friend nChartZone As enuPCDChartZone
	Friend nCompression As Short
	Sub New()
		' Shares the 14-byte rectangle layout, so FromBinary and ToBinary below must keep that
		' field order.
		mnStructLen += 14
		mnGraphType = enuGraphType.enuGraphTypeVLine
		mnVersion = CURRENT_VERSION
		lTag = -1
	End Sub
	Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
		MyBase.FromBinary(oReader)
		nPeriod = ByteToPeriodicity(oReader.ReadByte)
		nRealLine = oReader.ReadByte
		' Reserved
		oReader.ReadInt16()
		lTag = oReader.ReadInt32
		nChartZone = CType(oReader.ReadInt32, enuPCDChartZone)
		nCompression = oReader.ReadInt16
	End Sub
	Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
		MyBase.ToBinary(oWriter)
		oWriter.Write(PeriodicityToByte(nPeriod))
		oWriter.Write(nRealLine)
		' Reserved
		oWriter.Write(CShort(0))
		oWriter.Write(lTag)
     oWriter.Write(CInt(nChartZone))
     oWriter.Write(nCompression)
	End Sub
	Protected Overrides Function CheckGraphType() As Boolean
		Return mnGraphType = enuGraphType.enuGraphTypeVLine
	End Function
	Protected Overrides Sub ConvertSettings()
		mnVersion = CURRENT_VERSION
	End Sub
End Class
