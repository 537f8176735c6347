' Keeps geometry values for one symbol (height, trailing height, radius, body and roof colours),
' along with a signal, clock readings and a dated history. The current values live in the mn*
' fields, while per-pair records sit in matGeometryPC, one tGeometryRec for each periodicity and
' compression pair, which PCRecord finds or appends. PeriodicityCompression and RestorePC copy a
' pair's record into the current fields. Each Set call keeps the prior values as the start of an
' interpolation that the GetGeometryDataEx methods blend step by step, and raises a dirty flag
' only when something changed. History entries are kept in date order and located by FindRecord
' with a one-second tolerance and a cached next index; most methods log filtered exceptions
' instead of throwing.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modOTError
Imports VTPatternEngine70

''' <summary>
''' Registers the class for COM with a class identifier and an interface identifier, so its public
''' members are reachable from COM clients.
''' </summary>
<ComClass("17F933BB-B952-464D-A77F-0BA02139B478", "CC76AD53-BAF6-4407-939C-7C92A195E59B")> _
Public Class CGeometry

#Region "Local Variables"

	''' <summary>
	''' Set and read only through the Handle property; nothing in this class interprets the value.
	''' </summary>
	Private mnHandle As Int32
	Private msKey As String
	Private msList As String

	Private msSymbol As String
	Private msExchange As String
	Private msCountry As String

	Private mnSymbolType As enuSymbolType
	Private msGroup As String
	''' <summary>
	''' The current geometry values. GetGeometryData returns them, GetGeometryDataEx uses them as
	''' the end point of its blend, and PeriodicityCompression and RestorePC load them from a pair's
	''' record.
	''' </summary>
	Private mnHeight As Int32
	Private mnTrailHeight As Int32
	Private mnRadius As Byte
	Private mnBodyColor As Byte
	Private mnRoofColor As Byte
	Private mnSignalColor As Byte
	Private mbDataLoaded As Boolean

	''' <summary>
	''' The signal and its colour in mnSignalColor are written only by SetSignalData. They are
	''' neither interpolated nor stored per pair.
	''' </summary>
	Private mnSignal As Int32
	Private moPatternData As CPatternInfo
	''' <summary>
	''' Exposed as Bars; no other method in this class reads or writes it.
	''' </summary>
	Private mnSigBar As Int32

	''' <summary>
	''' Written by SetCompClockData and read by GetCompClockData. These values are held once per
	''' object, apart from the per-pair clock fields in the records.
	''' </summary>
	Private mfCompLeading As Single
	Private mfCompTrend As Single
	Private mnCompColor As Int32

	' Interpolation stuff...
	Private mnHeightOld As Int32
	Private mnTrailHeightOld As Int32
	Private mnRadiusOld As Byte
	Private mnBodyColorOld As Byte
	Private mnRoofColorOld As Byte

	' Dirty flag for state of properties vs ActiveX object...
	Private mbDirty As Boolean

	''' <summary>
	''' One record type serves two roles: entries of matGeometryPC keyed by nPeriodicity and
	''' nCompression, and entries of matHistory keyed by dDate. Every field is a value type, so
	''' assigning a record, as BackupPC and RestorePC do, copies it whole.
	''' </summary>
	Private Structure tGeometryRec
		Dim dDate As Date
		Dim nPeriodicity As enuPeriodicity
		Dim nCompression As Int16

		' Properties...
		Dim nHeight As Int32
		Dim nTrailHeight As Int32
		Dim nRadius As Byte
		Dim nBodyColor As Byte
		Dim nRoofColor As Byte

		' Interpolation stuff...
		Dim nHeightOld As Int32
		Dim nTrailHeightOld As Int32
		Dim nRadiusOld As Byte
		Dim nBodyColorOld As Byte
		Dim nRoofColorOld As Byte

		''' <summary>
		''' In per-pair records these hold the readings from SetClockDataPC. In history entries the
		''' same fields hold the readings passed to AddGeometryHist.
		''' </summary>
		Dim fClockLeading As Single
		Dim fClockTrend As Single
		Dim nClockColor As Int32

		Dim bDataLoaded As Boolean

		' Dirty flag for state of properties vs ActiveX object...
		Dim bDirty As Boolean

		' Group clock data...
		Dim fGroupClockLeading As Single
		Dim fGroupClockTrend As Single
		Dim nGroupClockColor As Int32
	End Structure

	''' <summary>
	''' Only the first mnPCCount entries are in use, and PCRecord grows the array one slot at a time
	''' when it is full.
	''' </summary>
	Private matGeometryPC() As tGeometryRec
	Private mnPCCount As Int32

	' Backup area for Geometry history data...
	Private matGeometryBak As tGeometryRec

	' A flag indicating the presence of valid backup data...
	Private mbBackup As Boolean

	' History of Geometry...
	Private matHistory() As tGeometryRec
	''' <summary>
	''' mnNumRec counts the live history entries and mnNumAlloc is the array's capacity. Entries 0
	''' to mnNumRec - 1 stay in ascending date order, which the binary search in FindRecord depends
	''' on.
	''' </summary>
	Private mnNumRec As Int32
	Private mnNumAlloc As Int32
	''' <summary>
	''' Holds the index FindRecord last matched, or -1 when no cache is usable; FindRecord first
	''' tests the entry right after it.
	''' </summary>
	Private mnLastIndex As Int32

	''' <summary>
	''' Maintained by AddReference and FreeReference and exposed through ReferenceCount; the class
	''' itself takes no action based on it.
	''' </summary>
	Private mnReferenceCount As Int32

	Private msStrategyName As String

#End Region

#Region "Friend Methods"

	''' <summary>
	''' Stores the identifying strings and type, marks the object dirty, and empties the history by
	''' zeroing its counters. The history array itself is kept, so with mnNumAlloc at zero the next
	''' AddGeometryHist re-dimensions it to 64 slots.
	''' </summary>
	Public Sub Initialize(ByVal sKey As String, ByVal sList As String, ByVal sSymbol As String, ByVal sGroupName As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
		Dim sNativeInfo As String = String.Empty

		Try

			' Share local variables...
			msKey = sKey
			msList = sList
			msSymbol = sSymbol
			msGroup = sGroupName
			msCountry = sCountry
			msExchange = sExchange
			mnSymbolType = nSymbolType
			mbDirty = True

			' Default data...
			mnNumRec = 0
			mnNumAlloc = 0
			mnLastIndex = -1

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			' Only exceptions that FilterNativeException accepts reach this handler. It logs the
			' managed stack together with the native details and returns without rethrowing, while
			' exceptions the filter declines propagate to the caller; the same handler recurs
			' throughout the class.
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Paired with FreeReference; the running count is read through ReferenceCount.
	''' </summary>
	Friend Sub AddReference()
		' Indicates that an object is referencing us...
		' Bump the count...
		mnReferenceCount = mnReferenceCount + 1

	End Sub

	''' <summary>
	''' Decrements only while the count is above zero, so an extra call leaves it at 0 instead of
	''' going negative.
	''' </summary>
	Friend Sub FreeReference()
		' Indicates that an object is not longer referencing us...
		' Bump the count down...
		If mnReferenceCount > 0 Then
			mnReferenceCount = mnReferenceCount - 1
		End If

	End Sub

	''' <summary>
	''' Replaces the signal and its colour and marks the object dirty only if either differs, so
	''' repeating the same values leaves Dirty as it was.
	''' </summary>
	Public Sub SetSignalData(ByVal lSignal As Int32, ByVal nSignalColor As Byte)
		Dim sNativeInfo As String = String.Empty

		Try

			' Determine if it is different...
			If mnSignal <> lSignal Or mnSignalColor <> nSignalColor Then
				' Value changed.
				mnSignal = lSignal
				mnSignalColor = nSignalColor

				' Set the dirty flag...
				mbDirty = True
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Copies the current values into the Old fields on every call, before the comparison, so each
	''' call starts a new interpolation from the values in place just before it. Calling twice with
	''' the same values therefore makes Old equal current, and GetGeometryDataEx then returns those
	''' values at every step. Dirty is set only when a value, including the loaded flag, changed.
	''' </summary>
	Public Sub SetGeometryData(ByVal nHeight As Int32, ByVal nTrailHeight As Int32, ByVal nRadius As Byte, ByVal nBodyColor As Byte, ByVal nRoofColor As Byte, ByVal bDataLoaded As Boolean)
		Dim sNativeInfo As String = String.Empty

		Try

			' Save off old value...
			mnHeightOld = mnHeight
			mnTrailHeightOld = mnTrailHeight
			mnRadiusOld = mnRadius
			mnBodyColorOld = mnBodyColor
			mnRoofColorOld = mnRoofColor

			' Determine if it is different...
			If mnHeight <> nHeight Or mnTrailHeight <> nTrailHeight Or mnRadius <> nRadius Or mnBodyColor <> nBodyColor Or mnRoofColor <> nRoofColor Or mbDataLoaded <> bDataLoaded Then
				' Value changed.
				mnHeight = nHeight
				mnTrailHeight = nTrailHeight
				mnRadius = nRadius
				mnBodyColor = nBodyColor
				mnRoofColor = nRoofColor

				mbDataLoaded = bDataLoaded

				' Set the dirty flag...
				mbDirty = True
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Applies the scheme of SetGeometryData to the pair's record, which PCRecord creates if
	''' missing. It sets the record's bDirty rather than the object's Dirty, and the current fields
	''' stay untouched until PeriodicityCompression or RestorePC copies the record.
	''' </summary>
	Public Sub SetGeometryDataPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal nHeight As Int32, ByVal nTrailHeight As Int32, ByVal nRadius As Byte, ByVal nBodyColor As Byte, ByVal nRoofColor As Byte, ByVal bDataLoaded As Boolean)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			Index = PCRecord(nPeriodicity, nCompression)

			With matGeometryPC(Index)
				' Save off old value...
				.nHeightOld = .nHeight
				.nTrailHeightOld = .nTrailHeight
				.nRadiusOld = .nRadius
				.nBodyColorOld = .nBodyColor
				.nRoofColorOld = .nRoofColor

				' Determine if it is different...
				If .nHeight <> nHeight Or .nTrailHeight <> nTrailHeight Or .nRadius <> nRadius Or .nBodyColor <> nBodyColor Or .nRoofColor <> nRoofColor Or .bDataLoaded <> bDataLoaded Then
					' Value changed.
					.nHeight = nHeight
					.nTrailHeight = nTrailHeight
					.nRadius = nRadius
					.nBodyColor = nBodyColor
					.nRoofColor = nRoofColor
					.bDataLoaded = bDataLoaded
					.bDirty = True
				End If

			End With

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Returns the current values with no blending; GetGeometryDataEx gives the interpolated ones.
	''' </summary>
	Public Sub GetGeometryData(ByRef nHeight As Int32, ByRef nTrailHeight As Int32, ByRef lSignal As Int32, ByRef nSignalColor As Byte, ByRef nRadius As Byte, ByRef nBodyColor As Byte, ByRef nRoofColor As Byte, ByRef bDataLoaded As Boolean)
		Dim sNativeInfo As String = String.Empty

		Try

			' Get the data...
			nHeight = mnHeight
			nTrailHeight = mnTrailHeight
			nRadius = mnRadius
			nBodyColor = mnBodyColor
			nRoofColor = mnRoofColor
			bDataLoaded = mbDataLoaded
			lSignal = mnSignal
			nSignalColor = mnSignalColor

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Reads a pair's stored values. Because PCRecord appends unknown pairs, asking for a new pair
	''' adds a record whose fields are all zero or False, not the defaults that ResetGeometryPC
	''' writes.
	''' </summary>
	Public Sub GetGeometryDataPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByRef nHeight As Int32, ByRef nTrailHeight As Int32, ByRef nRadius As Byte, ByRef nBodyColor As Byte, ByRef nRoofColor As Byte, ByRef bDataLoaded As Boolean)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			Index = PCRecord(nPeriodicity, nCompression)

			With matGeometryPC(Index)
				' Get the data...
				nHeight = .nHeight
				nTrailHeight = .nTrailHeight
				nRadius = .nRadius
				nBodyColor = .nBodyColor
				nRoofColor = .nRoofColor
				bDataLoaded = .bDataLoaded
			End With

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Leading, trend and colour are written together, and only when leading or trend differs from
	''' the record. A call that differs in colour alone stores nothing. No dirty flag is touched.
	''' </summary>
	Public Sub SetClockDataPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal fClockLeading As Single, ByVal fClockTrend As Single, ByVal nClockColor As Int32)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			Index = PCRecord(nPeriodicity, nCompression)

			With matGeometryPC(Index)
				' Determine if it is different...
				If .fClockLeading <> fClockLeading Or .fClockTrend <> fClockTrend Then
					' Value changed.
					.fClockLeading = fClockLeading
					.fClockTrend = fClockTrend
					.nClockColor = nClockColor
				End If

			End With

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Stores the three values unconditionally and leaves Dirty alone.
	''' </summary>
	Public Sub SetCompClockData(ByVal fClockLeading As Single, ByVal fClockTrend As Single, ByVal nClockColor As Int32)
		Dim sNativeInfo As String = String.Empty

		Try

			mfCompLeading = fClockLeading
			mfCompTrend = fClockTrend
			mnCompColor = nClockColor

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	Public Sub GetCompClockData(ByRef fClockLeading As Single, ByRef fClockTrend As Single, ByRef nClockColor As Int32)
		Dim sNativeInfo As String = String.Empty

		Try

			fClockLeading = mfCompLeading
			fClockTrend = mfCompTrend
			nClockColor = mnCompColor

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' The group clock counterpart of SetClockDataPC, following the same rule: the colour is stored
	''' only along with a change in leading or trend.
	''' </summary>
	Public Sub SetGroupClockDataPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal fClockLeading As Single, ByVal fClockTrend As Single, ByVal nClockColor As Int32)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			Index = PCRecord(nPeriodicity, nCompression)

			With matGeometryPC(Index)
				' Determine if it is different...
				If .fGroupClockLeading <> fClockLeading Or .fGroupClockTrend <> fClockTrend Then
					' Value changed.
					.fGroupClockLeading = fClockLeading
					.fGroupClockTrend = fClockTrend
					.nGroupClockColor = nClockColor
				End If

			End With

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Returns the group clock values last stored by SetGroupClockDataPC for this pair.
	''' </summary>
	Public Sub GetGroupClockDataPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByRef fClockLeading As Single, ByRef fClockTrend As Single, ByRef nClockColor As Int32)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			Index = PCRecord(nPeriodicity, nCompression)

			With matGeometryPC(Index)
				fClockLeading = .fGroupClockLeading
				fClockTrend = .fGroupClockTrend
				nClockColor = .nGroupClockColor
			End With

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Returns the per-pair clock values from SetClockDataPC; a pair seen for the first time yields
	''' zeros from its new record.
	''' </summary>
	Public Sub GetClockDataPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByRef fClockLeading As Single, ByRef fClockTrend As Single, ByRef nClockColor As Int32)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			Index = PCRecord(nPeriodicity, nCompression)

			With matGeometryPC(Index)
				fClockLeading = .fClockLeading
				fClockTrend = .fClockTrend
				nClockColor = .nClockColor
			End With

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Blends from the Old values saved by SetGeometryData toward the current ones by the fraction
	''' nStep / nNumSteps, so nStep equal to nNumSteps yields the current values. The integer
	''' division with / produces a Double, which CSng narrows before use.
	''' </summary>
	Public Sub GetGeometryDataEx(ByVal nStep As Int32, ByVal nNumSteps As Int32, ByRef nHeight As Int32, ByRef nTrailHeight As Int32, ByRef lSignal As Int32, ByRef nSignalColor As Byte, ByRef nRadius As Byte, ByRef nBodyColor As Byte, ByRef nRoofColor As Byte, ByRef bDataLoaded As Boolean)
		Dim sNativeInfo As String = String.Empty

		Try

			' Get the data...
			If (nStep < nNumSteps) Then
				' Need to interpolate...
				If Math.Abs(mnTrailHeightOld) < Math.Abs(mnHeightOld) AndAlso ((mnTrailHeightOld > 0) = (mnHeightOld > 0)) Then
					' The trail jumps straight to its new value when the old trail lay inside the
					' old height on the same side of zero; zero counts as not positive in this
					' side test. Example: heightOld 10 with trailOld 4 returns mnTrailHeight at
					' every step.
					nTrailHeight = mnTrailHeight
				ElseIf (mnTrailHeightOld > 0) <> (mnTrailHeight > 0) Then
					' A trail whose old and new values lie on different sides of zero also jumps
					' instead of passing through zero.
					nTrailHeight = mnTrailHeight
				Else
					' Otherwise the trail blends linearly; trailOld 20, trail 0 at step 1 of 4
					' gives 20 + (0 - 20) * 0.25 = 15.
					nTrailHeight = CInt(mnTrailHeightOld + ((mnTrailHeight - mnTrailHeightOld) * CSng(nStep / nNumSteps)))
				End If
				' While steps remain, height blends linearly. CInt rounds halves to even, so
				' heightOld 10 and height 15 at step 1 of 2 give 12.5, which becomes 12.
				nHeight = CInt(mnHeightOld + ((mnHeight - mnHeightOld) * CSng(nStep / nNumSteps)))

			Else
				' At or past the last step, both heights are exactly the current values.
				nTrailHeight = mnTrailHeight
				nHeight = mnHeight
			End If

			' Radius and colours blend outside the step test and equal the current values when
			' nStep equals nNumSteps. CInt on the new value makes the difference an Int32, because
			' subtracting a larger Byte from a smaller one would overflow. Radius old 200, new 100
			' at step 1 of 2 gives 200 + (-100) * 0.5 = 150.
			nRadius = CByte(mnRadiusOld + ((CInt(mnRadius) - mnRadiusOld) * CSng(nStep / nNumSteps)))
			nBodyColor = CByte(mnBodyColorOld + ((CInt(mnBodyColor) - mnBodyColorOld) * CSng(nStep / nNumSteps)))
			nRoofColor = CByte(mnRoofColorOld + ((CInt(mnRoofColor) - mnRoofColorOld) * CSng(nStep / nNumSteps)))
			bDataLoaded = mbDataLoaded
			lSignal = mnSignal
			nSignalColor = mnSignalColor

			' See if we cross the zero height boundry...
			If (nHeight > 0 And nTrailHeight < 0) Or (nHeight < 0 And nTrailHeight > 0) Then
				' When the height and trail end on opposite sides of zero, the trail is pinned to
				' 0; height -2 with trail 3 returns trail 0.
				nTrailHeight = 0
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' The per-pair version blends every value linearly, with neither the trail snapping nor the
	''' step limit of GetGeometryDataEx. It then applies the same zero-crossing clamp and returns no
	''' signal.
	''' </summary>
	Public Sub GetGeometryDataExPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal nStep As Int32, ByVal nNumSteps As Int32, ByRef nHeight As Int32, ByRef nTrailHeight As Int32, ByRef nRadius As Byte, ByRef nBodyColor As Byte, ByRef nRoofColor As Byte, ByRef bDataLoaded As Boolean)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			Index = PCRecord(nPeriodicity, nCompression)

			' Get the data...
			With matGeometryPC(Index)
				nHeight = CInt(.nHeightOld + ((.nHeight - .nHeightOld) * CSng(nStep / nNumSteps)))
				nTrailHeight = CInt(.nTrailHeightOld + ((.nTrailHeight - .nTrailHeightOld) * CSng(nStep / nNumSteps)))
				nRadius = CByte(.nRadiusOld + ((CInt(.nRadius) - .nRadiusOld) * CSng(nStep / nNumSteps)))
				nBodyColor = CByte(.nBodyColorOld + ((CInt(.nBodyColor) - .nBodyColorOld) * CSng(nStep / nNumSteps)))
				nRoofColor = CByte(.nRoofColorOld + ((CInt(.nRoofColor) - .nRoofColorOld) * CSng(nStep / nNumSteps)))
				' The loaded flag comes from the record.
				bDataLoaded = .bDataLoaded
			End With

			' See if we cross the zero height boundry...
			If (nHeight > 0 And nTrailHeight < 0) Or (nHeight < 0 And nTrailHeight > 0) Then
				nTrailHeight = 0
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Copies the pair's whole record into the single backup slot, replacing any earlier backup
	''' whichever pair it came from.
	''' </summary>
	Public Sub BackupPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			Index = PCRecord(nPeriodicity, nCompression)
			' Create a backup of them...
			matGeometryBak = matGeometryPC(Index)
			mbBackup = True

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Writes the backup into the given pair's slot, loads it into the current fields and marks the
	''' object dirty. The backup can be used only once: later calls return at once until BackupPC
	''' runs again.
	''' </summary>
	Public Sub RestorePC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			' See if there is valid backup data...
			If Not mbBackup Then
				Return
			End If

			' Get the index...
			Index = PCRecord(nPeriodicity, nCompression)

			' Move the local data back into the array...
			matGeometryPC(Index) = matGeometryBak

			' Flag it as fetched...
			With matGeometryPC(Index)
				' Re-stamps the key fields so the slot still answers to this pair, even when the
				' backup was taken from another one.
				.nPeriodicity = nPeriodicity
				.nCompression = nCompression
				mnHeight = .nHeight
				mnTrailHeight = .nTrailHeight
				mnRadius = .nRadius
				mnBodyColor = .nBodyColor
				mnRoofColor = .nRoofColor
				mbDataLoaded = .bDataLoaded
				mbDirty = True
			End With

			' Reset the flags...
			mbBackup = False

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Makes a pair current by copying its geometry and loaded flag into the current fields and
	''' taking Dirty from the record's bDirty. The Old interpolation values and the signal keep what
	''' they held.
	''' </summary>
	Public Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			Index = PCRecord(nPeriodicity, nCompression)

			With matGeometryPC(Index)
				mnHeight = .nHeight
				mnTrailHeight = .nTrailHeight
				mnRadius = .nRadius
				mnBodyColor = .nBodyColor
				mnRoofColor = .nRoofColor
				mbDataLoaded = .bDataLoaded
				mbDirty = .bDirty
			End With


		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Inserts or overwrites the history entry for dDate while keeping entries in ascending date
	''' order. An existing entry within one second of dDate is overwritten in place. Otherwise
	''' capacity grows in blocks of 64, and later entries shift up one slot to open a gap.
	''' </summary>
	Public Sub AddGeometryHist(ByVal dDate As Date, ByVal nHeight As Int32, ByVal nTrailHeight As Int32, ByVal nRadius As Byte, ByVal nBodyColor As Byte, ByVal nRoofColor As Byte, ByVal fClockLeading As Single, ByVal fClockTrend As Single)
		Dim Index As Int32
		Dim SaveIndex As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			' Find the record...
			Index = FindRecord(dDate, True)

			' Need to insert a blank record?
			If Index < 0 Then
				' No match could be found, make sure we have room for a new record...
				If mnNumRec >= mnNumAlloc Then
					' Resize and preserve history buffer...
					mnNumAlloc = mnNumAlloc + 64
					' ReDim Preserve also works on the empty array, so the first add creates slots
					' 0 to 63 and the 65th raises capacity to 128.
					ReDim Preserve matHistory(mnNumAlloc - 1)
				End If

				' Are we adding in the middle?
				If mnNumRec > 0 Then
					' A date later than the last entry is appended at mnNumRec without shifting
					' anything.
					If dDate > (matHistory(mnNumRec - 1).dDate) Then
						Index = mnNumRec
					ElseIf dDate < (matHistory(0).dDate) Then
						' A date earlier than the first moves every entry up one slot, which fits
						' because capacity now exceeds mnNumRec.
						For Index = mnNumRec To 1 Step -1
							matHistory(Index) = matHistory(Index - 1)
						Next Index
						Index = 0
					Else
						' An inexact search returns the last entry dated before dDate, and the new
						' entry goes just after it. Example: entries on day 1, 3 and 5 with a new
						' date on day 4 give index 1, so the day 5 entry moves to slot 3 and the
						' new one is written at slot 2.
						Index = FindRecord(dDate, False)
						Index = Index + 1

						' Make room for the new record...
						For SaveIndex = mnNumRec To Index Step -1
							matHistory(SaveIndex) = matHistory(SaveIndex - 1)
						Next SaveIndex
					End If
				Else
					Index = 0
				End If

				' Update...
				mnNumRec = mnNumRec + 1
			End If

			' Add data...
			With matHistory(Index)
				' Only these fields are written. The rest of the slot keeps what it held, which
				' after a shift is a copy of the entry that moved up.
				.dDate = dDate
				.nHeight = nHeight
				.nTrailHeight = nTrailHeight
				.nRadius = nRadius
				.nBodyColor = nBodyColor
				.nRoofColor = nRoofColor
				.fClockLeading = fClockLeading
				.fClockTrend = fClockTrend
			End With

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Looks up an entry within one second of dDate and returns its values with True. With no such
	''' entry it returns False and leaves the outputs unchanged; it also returns False after a
	''' logged failure, since the function value keeps its default.
	''' </summary>
	Public Function GetGeometryHist(ByVal dDate As Date, ByRef nHeight As Int32, ByRef nTrailHeight As Int32, ByRef nRadius As Byte, ByRef nBodyColor As Byte, ByRef nRoofColor As Byte, ByRef fClockLeading As Single, ByRef fClockTrend As Single) As Boolean
		Dim nIndex As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			' Find the record...
			nIndex = FindRecord(dDate, True)
			If nIndex < 0 Then
				' No match could be found...
				GetGeometryHist = False
				Exit Function

			End If

			' Give the data...
			With matHistory(nIndex)
				nHeight = .nHeight
				nTrailHeight = .nTrailHeight
				nRadius = .nRadius
				nBodyColor = .nBodyColor
				nRoofColor = .nRoofColor
				fClockLeading = .fClockLeading
				fClockTrend = .fClockTrend
			End With

			GetGeometryHist = True

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Function

	''' <summary>
	''' Drops the history array and resets all counters, including the search cache.
	''' </summary>
	Public Sub ResetHistory()
		Dim sNativeInfo As String = String.Empty

		Try

			' Reset the history...
			Erase matHistory
			mnNumRec = 0
			mnNumAlloc = 0
			mnLastIndex = -1

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Restores each pair's geometry and clock readings to the defaults that ResetGeometry uses for
	''' the current fields, then resets those fields too. Each record's dirty and loaded flags and
	''' its group clock are left as they were.
	''' </summary>
	Public Sub ResetAllGeometry()
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			For Index = 0 To mnPCCount - 1
				With matGeometryPC(Index)
					.nHeight = 0
					.nTrailHeight = 0
					.nRadius = 4
					.nBodyColor = 128
					.nRoofColor = 129
					.fClockLeading = 0
					.fClockTrend = 0
				End With
			Next Index

			Call ResetGeometry()

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Passes each pair's body and roof colour through goTransform.AdjustSaturation, with True for
	''' body and False for roof, along with the matching previous saturation. The current fields are
	''' not changed and pick up new colours only when PeriodicityCompression next loads a pair.
	''' </summary>
	Public Sub AdjustSaturation(ByVal nPrevBodySaturation As Int32, ByVal nPrevRoofSaturation As Int32)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			For Index = 0 To mnPCCount - 1
				With matGeometryPC(Index)
					.nBodyColor = goTransform.AdjustSaturation(True, .nBodyColor, nPrevBodySaturation)
					.nRoofColor = goTransform.AdjustSaturation(False, .nRoofColor, nPrevRoofSaturation)
				End With
			Next Index


		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Puts the current fields back to their defaults and clears both Dirty and the loaded flag.
	''' The Old interpolation values and the signal are not touched.
	''' </summary>
	Public Sub ResetGeometry()
		Dim sNativeInfo As String = String.Empty

		Try

			' Reset the data...
			mnHeight = 0
			mnTrailHeight = 0
			mnRadius = 4
			mnBodyColor = 128
			mnRoofColor = 129
			mbDirty = False

			mbDataLoaded = False

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

	''' <summary>
	''' Resets the pair's record, including its dirty and loaded flags. It then resets the current
	''' fields as well, whichever pair they were last loaded from.
	''' </summary>
	Public Sub ResetGeometryPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
		Dim Index As Int32
		Dim sNativeInfo As String = String.Empty

		Try

			' Clear it out...
			Index = PCRecord(nPeriodicity, nCompression)

			With matGeometryPC(Index)
				.nHeight = 0
				.nTrailHeight = 0
				.nRadius = 4
				.nBodyColor = 128
				.nRoofColor = 129
				.fClockLeading = 0
				.fClockTrend = 0
				.fClockLeading = 0
				.fClockTrend = 0
				.bDirty = False
				.bDataLoaded = False
			End With

			Call ResetGeometry()

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

		End Try

	End Sub

#End Region

#Region "Private Methods"

	''' <summary>
	''' Searches the sorted history for dDate, treating dates less than one second apart as equal.
	''' With bExactMatch it returns a matching index or -1. Without it, a miss returns the last
	''' entry dated before dDate, or 0 when there is none. A match updates mnLastIndex.
	''' </summary>
	Private Function FindRecord(ByVal dDate As Date, ByVal bExactMatch As Boolean) As Int32
		Dim TimeEpsilon As New TimeSpan(0, 0, 1)
		Dim dTest As TimeSpan
		Dim nLowerBound As Int32
		Dim nUpperBound As Int32
		Dim nTest As Int32

		If mnNumRec <= 0 Then Return -1

		' Quick check that we aren't check before the first item...
		dTest = dDate - matHistory(0).dDate
		' A date more than a second before the first entry returns -1 in both modes.
		If dTest < -TimeEpsilon Then Return -1

		' Special test for last record...
		nUpperBound = mnNumRec - 1
		dTest = dDate - matHistory(nUpperBound).dDate
		' Past the last entry by more than a second, no exact match is possible, and an inexact
		' search answers with the last index.
		If dTest > TimeEpsilon Then
			If bExactMatch Then Return -1
			mnLastIndex = nUpperBound
			Return nUpperBound
		End If

		' Check the cached index...
		If mnLastIndex >= 0 And mnLastIndex < (mnNumRec - 1) Then
			' Callers walking the history in date order usually want the entry after the previous
			' match, so that one entry is tested before the binary search. A miss clears the
			' cache.
			If dDate - matHistory(mnLastIndex + 1).dDate < TimeEpsilon AndAlso matHistory(mnLastIndex + 1).dDate - dDate < TimeEpsilon Then
				' Just increment it by one...
				mnLastIndex = mnLastIndex + 1
				Return mnLastIndex
			Else
				' Flag that the cached index is no good...
				mnLastIndex = -1
			End If
		End If

		' Do a binary chop search to find a matching record...
		nLowerBound = 0

		' Loop until a match is found...
		Do While nLowerBound <= nUpperBound
			' Check the center...
			nTest = (nLowerBound + nUpperBound) \ 2
			' Matches when the two dates differ by less than one second in either direction.
			If dDate - matHistory(nTest).dDate < TimeEpsilon AndAlso matHistory(nTest).dDate - dDate < TimeEpsilon Then
				' Use this record...
				mnLastIndex = nTest
				Return nTest
			ElseIf matHistory(nTest).dDate > dDate Then
				' It must lie below this index...
				nUpperBound = nTest - 1
			Else
				' It must lie above this index...
				nLowerBound = nTest + 1
			End If

		Loop

		If bExactMatch Then Return -1

		' After the loop, nUpperBound is the last index dated before dDate, or -1 when none is;
		' these branches keep the result within 0 to mnNumRec - 1.
		If nUpperBound >= mnNumRec Then
			Return mnNumRec - 1
		ElseIf nUpperBound < 0 Then
			Return 0
		Else
			Return nUpperBound
		End If

	End Function

	''' <summary>
	''' Finds the record for a periodicity and compression pair by linear scan, or appends one
	''' holding only the key. Records are never removed, so each per-pair member called with a new
	''' pair grows matGeometryPC by one slot.
	''' </summary>
	Private Function PCRecord(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As Int32
		Dim Index As Int32
		Dim nRtnIndex As Int32

		' See if the record already exists...
		For Index = 0 To mnPCCount - 1
			If nPeriodicity = matGeometryPC(Index).nPeriodicity And nCompression = matGeometryPC(Index).nCompression Then
				' Return the index...
				Return Index
			End If
		Next Index

		' Make sure there is room for a new entry...
		If mnPCCount > UBound(matGeometryPC) Then
			' Resize and preserve the data...
			ReDim Preserve matGeometryPC(mnPCCount)
		End If

		' Add new weighting record to the end (last)...
		nRtnIndex = mnPCCount
		' The new slot is the one ReDim Preserve just added, so apart from the key written below
		' its fields start at zero or False.
		mnPCCount = mnPCCount + 1

		With matGeometryPC(nRtnIndex)
			.nPeriodicity = nPeriodicity
			.nCompression = nCompression
		End With

		' Return to caller...
		Return nRtnIndex

	End Function

#End Region

#Region "Public Properties"

	Public ReadOnly Property Key() As String
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return msKey

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

	End Property

	Public ReadOnly Property List() As String
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return msList

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

	End Property

	Public ReadOnly Property Symbol() As String
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return msSymbol

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

	End Property

	Public ReadOnly Property Country() As String
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return msCountry

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

	End Property

	Public ReadOnly Property Group() As String
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return msGroup

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

	End Property

	Public ReadOnly Property Exchange() As String
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return msExchange

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

	End Property

	Public ReadOnly Property SymbolType() As enuSymbolType
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return mnSymbolType

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

	End Property

	Public Property Handle() As Int32
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return mnHandle

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

		Set(ByVal Value As Int32)
			mnHandle = Value
		End Set

	End Property

	Friend ReadOnly Property ReferenceCount() As Int32
		Get
			' Looking for external reference count....
			ReferenceCount = mnReferenceCount
		End Get
	End Property

	''' <summary>
	''' Raised by the Set methods and RestorePC on change, cleared by ResetGeometry, and copied from
	''' a record by PeriodicityCompression. Callers can also clear it through this setter.
	''' </summary>
	Public Property Dirty() As Boolean
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return mbDirty

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

		Set(ByVal Value As Boolean)
			mbDirty = Value
		End Set
	End Property

	''' <summary>
	''' Reading or writing the flag for an unseen pair creates that pair's record. The record's flag
	''' stays separate from Dirty until PeriodicityCompression copies it.
	''' </summary>
	Public Property DirtyPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As Boolean
		Get
			Dim Index As Int32
			Dim sNativeInfo As String = String.Empty

			Try

				Index = PCRecord(nPeriodicity, nCompression)
				Return matGeometryPC(Index).bDirty

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

		Set(ByVal bDirty As Boolean)
			Dim Index As Int32

			Index = PCRecord(nPeriodicity, nCompression)
			matGeometryPC(Index).bDirty = bDirty
		End Set

	End Property

	Public ReadOnly Property Signal() As Int32
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return mnSignal

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

	End Property

	''' <summary>
	''' Assigning pattern data marks the object dirty, even when the same object is assigned again.
	''' </summary>
	Public Property PatternData() As CPatternInfo
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return moPatternData

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

		Set(ByVal Value As CPatternInfo)
			moPatternData = Value
			mbDirty = True
		End Set

	End Property

	''' <summary>
	''' Reads and writes mnSigBar, which no other method here uses.
	''' </summary>
	Public Property Bars() As Int32
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return mnSigBar

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

		Set(ByVal Value As Int32)
			mnSigBar = Value
		End Set
	End Property

	''' <summary>
	''' Returns the current height with no interpolation.
	''' </summary>
	Public ReadOnly Property Height() As Int32
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return mnHeight

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

	End Property

	Public Property StrategyName() As String
		Get
			Dim sNativeInfo As String = String.Empty

			Try

				Return msStrategyName

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

			End Try

		End Get

		Set(ByVal Value As String)
			msStrategyName = Value
		End Set

	End Property
#End Region

End Class
