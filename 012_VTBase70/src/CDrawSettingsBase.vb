Option Strict On
Option Explicit On

Imports System
Imports System.IO
Imports System.Runtime.InteropServices
''' <summary>
''' WriteToBinary lays out an Int32 total size, one graph-type byte, then ToBinary output starting
''' with the Int16 structure length and Int16 version. Derived classes write after MyBase.ToBinary
''' and must read back in the same order.
''' </summary>
Public MustInherit Class CDrawSettingsBase

#Region " Member Variables "
	'persist variables
	Protected mnStructLen As Short    'length of the structure as stored in binary
	Protected mnVersion As Short      'version of the object 
	Protected mnGraphType As enuGraphType 'type of the graph 

	''' <summary>
	''' Maps each older version to its stored length. LoadFromBinary looks up every version below
	''' mnVersion here, so a missing entry throws KeyNotFoundException.
	''' </summary>
	Protected mcolVersionAndLength As SortedList(Of Short, Integer)

#End Region

#Region " Constants "
    ''' <summary>
    ''' Matches the 4 bytes this class's ToBinary writes, two Int16 values.
    ''' </summary>
    Protected Const LENGTH As Integer = 4
#End Region

	''' <summary>
	''' Starts the stored length with this class's own 4 bytes; the derived classes add theirs and
	''' enter their older versions' lengths.
	''' </summary>
	Protected Sub New()
		mcolVersionAndLength = New SortedList(Of Short, Integer)
		mnStructLen = CShort(LENGTH)
	End Sub

	Protected Overridable Sub ToBinary(ByVal oWriter As BinaryWriter)
		oWriter.Write(mnStructLen)
		oWriter.Write(mnVersion)
	End Sub

	Protected Overridable Sub FromBinary(ByVal oReader As BinaryReader)
		mnStructLen = oReader.ReadInt16()
		mnVersion = oReader.ReadInt16()
	End Sub

	Protected MustOverride Function CheckGraphType() As Boolean
	Protected MustOverride Sub ConvertSettings()

	Public Property GraphType() As enuGraphType
		Get
			Dim sNativeStackInfo As String = String.Empty

			Try
				Return mnGraphType
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sNativeStackInfo), False)
			End Try
		End Get

		Set(ByVal Value As enuGraphType)
			mnGraphType = Value
		End Set
	End Property

	''' <summary>
	''' Negative values use bytes 128 to 254; for example, byte 254 gives -1. The subtraction runs
	''' in Integer, so it goes negative without overflowing a Byte.
	''' </summary>
	Protected Function ByteToPeriodicity(ByVal bPeriodicity As Byte) As enuPeriodicity
		If bPeriodicity < 128 Then
			'for the positive values the integer is the same as the byte
			Return CType(bPeriodicity, enuPeriodicity)
		Else
			'for negative values the integer is computed as byte value - 255
			Return CType(bPeriodicity - 255, enuPeriodicity)
		End If
	End Function

	''' <summary>
	''' Inverse of ByteToPeriodicity. A non-negative value must be below 128 to read back unchanged.
	''' A result outside 0 to 255 makes CType throw OverflowException.
	''' </summary>
	Protected Function PeriodicityToByte(ByVal nPeriodicity As enuPeriodicity) As Byte
		If nPeriodicity >= 0 Then
			'for the positive values the byte is the same as the integer
			Return CType(nPeriodicity, Byte)
		Else
			'for the negative values (monthly, yearly) the byte is 255 + enum value
			Return CType(255 + nPeriodicity, Byte)
		End If
	End Function

	Public Function WriteToBinary() As Byte()
		Const VARIABLE_SIZE As Integer = 1 'size of the byte holding the graph type
		Dim lStructureSize As Integer
		Dim sNativeStackInfo As String = String.Empty

		Try
			' Len of an Integer is 4, so with mnStructLen 40 the total is 4 + 1 + 40 = 45.
			lStructureSize = Len(lStructureSize) + VARIABLE_SIZE + mnStructLen

			' The capacity is only a starting size. The returned array holds oMS.Length bytes, the
			' count actually written, even if ToBinary writes more or fewer than mnStructLen.
			Dim oMS As New MemoryStream(lStructureSize)
			Dim oBW As New BinaryWriter(oMS)

			Try
				Dim abyData() As Byte

				With oBW
					.Write(lStructureSize)

					.Write(CByte(mnGraphType))

					ToBinary(oBW)

					ReDim abyData(CInt(oMS.Length - 1))
					oMS.ToArray.CopyTo(abyData, 0)

					Return abyData
				End With
			Finally
				' Closing the writer also closes the MemoryStream; the bytes are already copied
				' out by then.
				oBW.Close()
			End Try
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sNativeStackInfo), False)
		End Try
	End Function

	Public Function LoadFromBinary(ByVal abyData() As Byte) As Boolean
		Dim sNativeStackInfo As String = String.Empty

        Try
			Dim lStructureSize As Integer
			Dim lVariableSize As Integer = 0

			If abyData Is Nothing Then Return False

			Dim oMS As New MemoryStream(abyData)
			Dim oBR As New BinaryReader(oMS)

			Try
				With oBR
					lStructureSize = .ReadInt32

					' The version must be peeked before FromBinary, which overwrites mnVersion and
					' mnStructLen with the stored values. The class's own mnVersion is still
					' needed here to choose the expected length. Data shorter than 9 bytes throws
					' EndOfStreamException here.
					Dim nVersion As Short = ReadVersionOut(oBR)

					' Records at or above the current version are checked against the current
					' length, and older ones against their entry in mcolVersionAndLength.
					lVariableSize = mnStructLen
					If nVersion < mnVersion Then lVariableSize = mcolVersionAndLength(nVersion)

					' Example: an older version mapped to 30 needs a stored total of at least 4 +
					' 1 + 30 = 35.
					If lStructureSize < Len(lStructureSize) + 1 + lVariableSize Then
						Return False
					End If

					mnGraphType = CType(.ReadByte, enuGraphType)
					If Not CheckGraphType() Then
						Return False
					End If

					FromBinary(oBR)

					' Runs after FromBinary, when mnVersion holds the stored version rather than
					' the class's own.
					ConvertSettings()

					Return True
				End With
			Finally
				oBR.Close()
			End Try
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sNativeStackInfo), False)
		End Try
	End Function

    ''' <summary>
    ''' The version sits at offset 7, after 4 bytes of total size, 1 graph-type byte and 2 bytes of
    ''' structure length. The position is restored, so the next read is the graph type at offset 4.
    ''' </summary>
    Private Function ReadVersionOut(ByVal oReader As BinaryReader) As Short
        Dim lPos As Long
        Dim nVersion As Short

        lPos = oReader.BaseStream.Position
        oReader.BaseStream.Seek(7, SeekOrigin.Begin)
        nVersion = oReader.ReadInt16()
        oReader.BaseStream.Seek(lPos, SeekOrigin.Begin)

        Return nVersion
    End Function


End Class
