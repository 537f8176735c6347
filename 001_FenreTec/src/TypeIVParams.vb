' Holds six single-precision values for one day and moves them to and from a binary stream as a
' fixed 24-byte record. ToBinary and FromBinary use the same field order, and Size must equal the
' byte count they handle. Two comparisons order records field by field: one exactly, the other
' after rounding each value to a given number of decimals. Each method catches only exceptions
' that FilterNativeException accepts, passes them to LogError, and then returns the default value
' of its result type.
Option Explicit On
Option Strict On

Imports VTBase70.modOTError

Imports System.IO
Imports System.Runtime.InteropServices


''' <summary>
''' Implementing IComparable lets arrays and lists of these records sort by the exact field-by-field
''' order of CompareTo(Object).
''' </summary>
Public Structure TypeIVParams
    Implements IComparable

    Public fIVA As Single         'Today's compressed price
    Public fIVB As Single         'Today's global average reference
    Public fIVC As Single         'Today's volatility
    Public fIVD As Single         'Today's OI adjustment
    Public fIVE As Single         'Today's Put/Call OI adjustment
    Public fIVAvg As Single       'Today's implied volatility


    ''' <summary>
    ''' Returns True only when all six fields equal zero. Negative zero counts as zero, and a NaN in
    ''' any field makes the record non-empty. If a filtered exception is logged, the function
    ''' reaches End Function and returns False.
    ''' </summary>
    Public Function IsEmpty() As Boolean
        Dim sCapt As String = String.Empty
        Try

            Return ((fIVA = 0) AndAlso (fIVB = 0) AndAlso (fIVC = 0) AndAlso
                (fIVD = 0) AndAlso (fIVE = 0) AndAlso (fIVAvg = 0))

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCapt)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf &
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCapt, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads six 4-byte singles in the order ToBinary writes them. A stream that ends early throws
    ''' EndOfStreamException, and any fields read before that point keep their new values.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As BinaryReader)
        Dim sCapt As String = String.Empty
        Try

            fIVA = oBin.ReadSingle
            fIVB = oBin.ReadSingle
            fIVC = oBin.ReadSingle
            fIVD = oBin.ReadSingle
            fIVE = oBin.ReadSingle
            fIVAvg = oBin.ReadSingle

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCapt)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf &
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCapt, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes 24 bytes, fIVA first and fIVAvg last. Adding a field or changing this order means
    ''' FromBinary and Size must change the same way.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As BinaryWriter)
        Dim sCapt As String = String.Empty
        Try

            oBin.Write(fIVA)
            oBin.Write(fIVB)
            oBin.Write(fIVC)
            oBin.Write(fIVD)
            oBin.Write(fIVE)
            oBin.Write(fIVAvg)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCapt)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf &
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCapt, False)
        End Try
    End Sub

    Public Shared Function Size() As Integer
        Dim sCapt As String = String.Empty
        Try

            Dim nSize As Integer

            ' Len of a Single gives its storage size, 4 bytes, so Size is 6 * 4 = 24.
            nSize = 6 * Len(CSng(1))

            Return nSize

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCapt)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf &
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCapt, False)
        End Try
    End Function

    ''' <summary>
    ''' Rounds both values of each pair to nDecimals before comparing, so values that differ only
    ''' beyond that point compare equal. Math.Round widens the singles to Double and rounds halves
    ''' to even, and an nDecimals outside 0 to 15 throws ArgumentOutOfRangeException. With nDecimals
    ''' = 2, fIVA values of 1.234 and 1.236 become 1.23 and 1.24, which returns -1 before any later
    ''' field is checked.
    ''' </summary>
    Public Function CompareTo(ByVal tParams As TypeIVParams, ByVal nDecimals As Integer) As Integer
        Dim nResult As Integer
        Dim sCapt As String = String.Empty
        Try

            nResult = Math.Round(fIVA, nDecimals).CompareTo(Math.Round(tParams.fIVA, nDecimals))
            If (nResult <> 0) Then
                Return nResult
            End If

            nResult = Math.Round(fIVB, nDecimals).CompareTo(Math.Round(tParams.fIVB, nDecimals))
            If (nResult <> 0) Then
                Return nResult
            End If

            nResult = Math.Round(fIVC, nDecimals).CompareTo(Math.Round(tParams.fIVC, nDecimals))
            If (nResult <> 0) Then
                Return nResult
            End If

            nResult = Math.Round(fIVD, nDecimals).CompareTo(Math.Round(tParams.fIVD, nDecimals))
            If (nResult <> 0) Then
                Return nResult
            End If

            nResult = Math.Round(fIVE, nDecimals).CompareTo(Math.Round(tParams.fIVE, nDecimals))
            If (nResult <> 0) Then
                Return nResult
            End If

            nResult = Math.Round(fIVAvg, nDecimals).CompareTo(Math.Round(tParams.fIVAvg, nDecimals))
            If (nResult <> 0) Then
                Return nResult
            End If

            ' All six rounded pairs matched.
            Return 0

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCapt)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf &
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCapt, False)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same field order as the rounded overload, and the first unequal field decides the
    ''' result. An obj that is not a TypeIVParams makes DirectCast throw InvalidCastException.
    ''' Single.CompareTo ranks NaN below every number and equal to another NaN, so records holding
    ''' NaN still sort consistently.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim tParams As TypeIVParams
        Dim nResult As Integer
        Dim sCapt As String = String.Empty
        Try

            tParams = DirectCast(obj, TypeIVParams)
            nResult = fIVA.CompareTo(tParams.fIVA)
            If (nResult <> 0) Then
                Return nResult
            End If

            nResult = fIVB.CompareTo(tParams.fIVB)
            If (nResult <> 0) Then
                Return nResult
            End If

            nResult = fIVC.CompareTo(tParams.fIVC)
            If (nResult <> 0) Then
                Return nResult
            End If

            nResult = fIVD.CompareTo(tParams.fIVD)
            If (nResult <> 0) Then
                Return nResult
            End If

            nResult = fIVE.CompareTo(tParams.fIVE)
            If (nResult <> 0) Then
                Return nResult
            End If

            nResult = fIVAvg.CompareTo(tParams.fIVAvg)
            If (nResult <> 0) Then
                Return nResult
            End If

            Return 0

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCapt)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf &
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCapt, False)
        End Try
    End Function

    ''' <summary>
    ''' Produces one comma-separated line of name=value pairs, each value in general format, for
    ''' example IVA=1.5,IVB=0,IVC=0,IVD=0,IVE=0,IVAvg=0.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sCapt As String = String.Empty
        Try

            Return String.Format("IVA={0},IVB={1},IVC={2},IVD={3},IVE={4},IVAvg={5}",
                    Format(fIVA, "G"), Format(fIVB, "G"), Format(fIVC, "G"),
                    Format(fIVD, "G"), Format(fIVE, "G"), Format(fIVAvg, "G"))

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCapt)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf &
                            "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCapt, False)
        End Try
    End Function
End Structure
