' Holds one price record in an explicit-layout structure whose bytes are read either as OHLC and
' option-quote fields or, for optionable-stats records, as a rate plus call and put IV parameter
' blocks, with nPriceType choosing which view is live. FromBinary, ToBinary and Size share the
' per-type field order and byte counts of a record, so all three must change together. CheckPrices
' runs the validation chain in order: zero test, negative test, spike test, then high/low test.
' Each test reads the original values from Me and writes any repair into the caller's copy. The
' comparison and ToString members also branch on nPriceType to pick the fields that apply.
Option Strict On
Option Explicit On

Imports VTBase70.modOTError
Imports VTVendorUtils70.modVTVendorUtils
Imports VTUtility70.modVTUtility
Imports VTBase70.modVTBase

Imports System.IO
Imports System.Runtime.InteropServices


#Region " Public Data Structures "
<StructLayout(LayoutKind.Explicit)> _
Public Structure TypeQuote
    Implements IComparable
    ''' <summary>
    ''' FromBinary and ToBinary set this field, and CompareTo and ToString branch on it, but
    ''' ToBinary never writes it to the stream.
    ''' </summary>
    <FieldOffset(0)> Public nPriceType As enuPriceType ' Only on disk
    'OHLC
    <FieldOffset(2)> Public fOpen As Single
    <FieldOffset(6)> Public fHigh As Single
    <FieldOffset(10)> Public fLow As Single
    <FieldOffset(14)> Public fClose As Single
    <FieldOffset(18)> Public fVolume As Single
    ' Option quote
    <FieldOffset(22)> Public fOpenInt As Single
    <FieldOffset(26)> Public fBid As Single
    <FieldOffset(30)> Public fAsk As Single
    <FieldOffset(34)> Public fIV As Single
    <FieldOffset(38)> Public fDelta As Single
    <FieldOffset(42)> Public fGamma As Single
    <FieldOffset(46)> Public fTheta As Single
    <FieldOffset(50)> Public fVega As Single
    'Only on disk
    <FieldOffset(2)> Public fIR As Single
    ''' <summary>
    ''' fIR at offset 2 and these blocks at offsets 6 and 30 share their bytes with fOpen through
    ''' fVega, so assigning one view overwrites the other; only the view matching nPriceType holds
    ''' meaningful data.
    ''' </summary>
    <FieldOffset(6)> Public tIVCalls As TypeIVParams
    <FieldOffset(30)> Public tIVPuts As TypeIVParams

    ''' <summary>
    ''' Copies the five OHLCV values into this instance and leaves the option fields as they are;
    ''' CheckPrices uses it to seed the corrected quote with the current values before any repair.
    ''' </summary>
    Public Sub SetQuote(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single)
        Const sProcName As String = "SetQuote"
        Dim sCallStack As String = String.Empty

        Try

            Me.fOpen = fOpen
            Me.fHigh = fHigh
            Me.fLow = fLow
            Me.fClose = fClose
            Me.fVolume = fVolume

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            ' The When filter catches an exception only when FilterNativeException returns True;
            ' any other exception propagates to the caller. A caught exception is logged and the
            ' sub returns normally.
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Sub


    ' INPUT:	enuPriceQuoteError
    ' OUTPUT:	enuPriceQuoteError - indicates if there were problems with the OHLC
    ' NOTES:	This function checks if OHLC prices are OK.
    '			There are several things that could be wrong with prices:
    '				1. Zero prices
    '				2. Open, High or Low price is a spike (high or low or wrong number)
    '				3. High or Low price is wrong (should be max or min of OHCL, but its not)
    ' The function will try to correct one potential error at each step until it determines that there are no more errors
    ' or that there are multiple errors and it can't correct them all (so it reports an error)
    Public Function CheckPrices(ByRef tCorrectedQuote As TypeQuote, ByRef nPrice As enuPriceMask, ByRef bCorrected As Boolean) As enuPriceError

        Const sProcName As String = "CheckPrices"
        Dim sCallStack As String = String.Empty
        Dim nRC As enuPriceError

        Try
            ' Each check resets bCorrected, and the zero check also resets nPrice, so on return
            ' both describe only the last check that ran.
            bCorrected = False
            nPrice = enuPriceMask.enuNone
            ' Every later check reads Me and writes repairs only into tCorrectedQuote, so a repair
            ' made by one check is not seen by a later check in the same call.
            tCorrectedQuote.SetQuote(fOpen, fHigh, fLow, fClose, fVolume)

            '************************************
            ' Check for zeroes or negatives
            If Me.CheckForZeroPrices(False, tCorrectedQuote, nPrice, bCorrected) Then
                ' The mask equals enuClose only when close is the sole zero price. For example,
                ' O=10,H=11,L=9,C=0 gives enuClose and returns enuNone, while O=0,C=0 gives
                ' enuOpen Or enuClose and returns enuZero.
                If (nPrice And enuPriceMask.enuClose) = 0 OrElse nPrice <> enuPriceMask.enuClose Then
                    nRC = enuPriceError.enuZero
                Else
                    ' If only close is zero and nothing else is zero - this is still OK
                    nRC = enuPriceError.enuNone
                End If
                Return nRC
            ElseIf Me.CheckForZeroPrices(True, tCorrectedQuote, nPrice, bCorrected) Then
                nRC = enuPriceError.enuNegative
                Return nRC
            End If

            '************************************
            ' Check for spikes
            If Not Me.CheckForPriceSpikes(tCorrectedQuote, nPrice, bCorrected) Then
                ' This test is reached only when no price is zero or negative, so none of the
                ' divisors in the spike ratios is zero here.
                nRC = enuPriceError.enuSpike
                Return nRC
            End If

            '************************************
            ' Check high and low prices
            If Not Me.CheckHighLowPrices(tCorrectedQuote, nPrice, bCorrected) Then
                ' This test is reached only when no spike was found; whenever it fails, it has
                ' also written a repair into tCorrectedQuote.
                nRC = enuPriceError.enuHighLow
                Return nRC
            End If

            nRC = enuPriceError.enuNone

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

        ' Reached after the last check passes, or after a filtered exception; in that case nRC
        ' holds whatever it was last assigned, or its default value if it was never assigned.
        Return nRC

    End Function

    ' INPUT:	bNegative - wheter we look for negative error or zero
    ' OUTPUT:	Boolean - indicates if there were problems with the OHLC
    Public Function CheckForZeroPrices(ByVal bNegative As Boolean, ByRef tNewQuote As TypeQuote, ByRef nPrice As enuPriceMask, ByRef bCorrected As Boolean) As Boolean

        Const sProcName As String = "CheckForZeroPrices"
        Dim sCallStack As String = String.Empty

        Try

            ' Returns True when any of O/H/L/C fails the test (equal to zero when bNegative is
            ' False, below zero when True), with nPrice holding one bit per failing price.
            bCorrected = False
            nPrice = enuPriceMask.enuNone

            ' And binds tighter than OrElse, so this reads (zero test) OrElse (negative test). A
            ' bad open is repaired from close only when the other three prices are equal; for
            ' example, O=0,H=L=C=5 sets the corrected open to 5. Otherwise the bit is set with no
            ' repair.
            If Not bNegative And Me.fOpen = 0 OrElse bNegative And Me.fOpen < 0 Then

                If Me.fLow = Me.fHigh And Me.fLow = Me.fClose Then
                    tNewQuote.fOpen = Me.fClose
                    bCorrected = True
                End If
                nPrice = nPrice Or enuPriceMask.enuOpen

            End If

            If Not bNegative And Me.fHigh = 0 OrElse bNegative And Me.fHigh < 0 Then

                ' The same rule holds for each remaining price: a repair is made only when the
                ' other three prices agree.
                If Me.fOpen = Me.fLow And Me.fOpen = Me.fClose Then
                    tNewQuote.fHigh = Me.fClose
                    bCorrected = True
                End If
                nPrice = nPrice Or enuPriceMask.enuHigh

            End If

            If Not bNegative And Me.fLow = 0 OrElse bNegative And Me.fLow < 0 Then

                If Me.fOpen = Me.fHigh And Me.fOpen = Me.fClose Then
                    tNewQuote.fLow = Me.fClose
                    bCorrected = True
                End If
                nPrice = nPrice Or enuPriceMask.enuLow

            End If

            If Not bNegative And Me.fClose = 0 OrElse bNegative And Me.fClose < 0 Then

                If Me.fOpen = Me.fLow And Me.fOpen = Me.fHigh Then
                    ' Close is rebuilt from open because close is the value being repaired; the
                    ' other prices are rebuilt from close.
                    tNewQuote.fClose = Me.fOpen
                    bCorrected = True
                End If
                nPrice = nPrice Or enuPriceMask.enuClose

            End If

            '**************************************************
            ' Check for only one price out of line
            If Me.fOpen <> 0 And Me.fHigh = 0 And Me.fLow = 0 And Me.fClose = 0 Then
                ' When only open is non-zero, for example O=7 and H=L=C=0, high, low and close are
                ' all set to 7. This test uses zero whatever bNegative is. It leaves nPrice as it
                ' is, so the high, low and close bits stay set.
                tNewQuote.fHigh = Me.fOpen
                tNewQuote.fLow = Me.fOpen
                tNewQuote.fClose = Me.fOpen
                bCorrected = True
            End If

            ' The repairs never clear a bit, so True still marks the record as bad even when
            ' bCorrected is True.
            Return (nPrice <> enuPriceMask.enuNone)
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            ' After a filtered exception the function falls off the end and returns False.
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Function

    ' OUTPUT:	Boolean - indicates if there were problems with the OHLC
    ' NOTES:	This checks to see if there are any spikes in the prices
    Public Function CheckForPriceSpikes(ByRef tNewQuote As TypeQuote, ByRef nPrice As enuPriceMask, ByRef bCorrected As Boolean) As Boolean

        Const sProcName As String = "CheckForPriceSpikes"
        Dim sCallStack As String = String.Empty
        Dim fAvg As Single
        Dim fMaxDiffPct As Single

        Try

            ' nPrice is assigned only when a spike is found, and it is then replaced rather than
            ' combined, so each call reports at most one price.
            bCorrected = False

            ' Determine the difference percentage to compare to
            fMaxDiffPct = Me.DetermineMaxDiffPct()

            '*****************************************************************
            fAvg = (Me.fHigh + Me.fLow + Me.fClose) / 3

            ' Test OP
            If Math.Abs((Me.fOpen - fAvg) / Me.fOpen) > fMaxDiffPct Then
                ' The ratio divides by the tested price rather than by the average, and the limit
                ' is a ratio (1.5 means 150%). For O=2,H=11,L=9,C=10 the limit is 1.5 and the
                ' average of the others is 10, so |2-10|/2 = 4 and open is flagged. A price above
                ' the average gives a ratio under 1.
                If Me.fOpen = 0 And (Me.fLow = Me.fHigh And Me.fLow = Me.fClose) Then
                    tNewQuote.fOpen = Me.fClose
                    bCorrected = True
                End If
                ' nPrice is set whether or not a repair was written; when called from CheckPrices
                ' no price is zero here, so the repair branch above is not taken.
                nPrice = enuPriceMask.enuOpen
                Return False
            End If

            '*****************************************************************
            ' Assuming OP/CL are correct, test HI and then LO
            fAvg = (Me.fOpen + Me.fLow + Me.fClose) / 3

            ' Test HI
            If Math.Abs((Me.fHigh - fAvg) / Me.fHigh) > fMaxDiffPct Then
                ' Each later test uses the same ratio against the average of the other three
                ' prices. Testing stops at the first flagged price, so a flagged open hides any
                ' spike in high, low or close.
                If Me.fHigh = 0 And (Me.fOpen = Me.fLow And Me.fOpen = Me.fClose) Then
                    tNewQuote.fHigh = Me.fClose
                    bCorrected = True
                End If
                nPrice = enuPriceMask.enuHigh
                Return False
            End If

            fAvg = (Me.fOpen + Me.fHigh + Me.fClose) / 3
            ' Test LO
            If Math.Abs((Me.fLow - fAvg) / Me.fLow) > fMaxDiffPct Then
                If Me.fLow = 0 And (Me.fOpen = Me.fHigh And Me.fOpen = Me.fClose) Then
                    tNewQuote.fLow = Me.fClose
                    bCorrected = True
                End If
                nPrice = enuPriceMask.enuLow
                Return False
            End If

            '*****************************************************************
            ' Assuming HI/LO are correct, test CL
            fAvg = (Me.fOpen + Me.fHigh + Me.fLow) / 3

            ' Test CL
            If Math.Abs((Me.fClose - fAvg) / Me.fClose) > fMaxDiffPct Then
                If Me.fClose = 0 And (Me.fOpen = Me.fLow And Me.fOpen = Me.fHigh) Then
                    tNewQuote.fClose = Me.fOpen
                    bCorrected = True
                End If
                nPrice = enuPriceMask.enuClose
                Return False
            End If

            ' All four prices are within the limit; bCorrected stays False and nPrice keeps the
            ' value the caller passed in.
            Return True

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            ' After a filtered exception the function returns False, the same result as a detected
            ' spike.
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Function

    ' OUTPUT:	Boolean - indicates if there were problems with the OHLC
    ' NOTES:	This checks to see if HI/LO are set to max and min of all prices
    Public Function CheckHighLowPrices(ByRef tNewQuote As TypeQuote, ByRef nPrice As enuPriceMask, ByRef bCorrected As Boolean) As Boolean

        Const sProcName As String = "CheckHighLowPrices"
        Dim sCallStack As String = String.Empty

        Try

            ' If the high is lower than one of the other prices then correct
            bCorrected = False
            ' Or evaluates all three comparisons, and high is replaced by the largest of open, low
            ' and close. For example, O=10,H=9,L=8,C=11 sets the corrected high to 11.
            If Me.fHigh < Me.fOpen Or Me.fHigh < Me.fClose Or Me.fHigh < Me.fLow Then
                tNewQuote.fHigh = Math.Max(Me.fOpen, Math.Max(Me.fLow, Me.fClose))
                nPrice = enuPriceMask.enuHigh
                bCorrected = True
                Return False
            End If

            ' If the low is higher than one of the other prices then correct
            If Me.fLow > Me.fOpen Or Me.fLow > Me.fClose Or Me.fLow > Me.fHigh Then
                ' This is reached only with a valid high. Low is replaced by the smallest of open,
                ' high and close; for example, O=10,H=12,L=11,C=9 gives 9. At most one of high or
                ' low is repaired per call.
                tNewQuote.fLow = Math.Min(Me.fOpen, Math.Min(Me.fHigh, Me.fClose))
                nPrice = enuPriceMask.enuLow
                bCorrected = True
                Return False
            End If

            ' Both bounds hold, and nPrice is not touched on this path.
            Return True

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Function

    ' OUTPUT:	MaxDiff Percentage
    ' NOTES:	This determines maximum percentage difference that one of the prices can be from the average of othe other three
    Private Function DetermineMaxDiffPct() As Single

        Const sProcName As String = "DetermineMaxDiffPct"
        Dim sCallStack As String = String.Empty
        Dim fMaxPrice As Single

        ' Determine the diff percent based on the max price
        fMaxPrice = Math.Max(Me.fOpen, Math.Max(Me.fHigh, Math.Max(Me.fLow, Me.fClose)))
        ' The limit is keyed by the largest of the four prices and shrinks as prices grow. For
        ' example, a max of 0.05 falls in the below-0.1 band and gives 50, a max of 7 gives 3, and
        ' anything from 10 up gives 1.5. This method has no Try block, so its exceptions reach the
        ' caller directly.
        If fMaxPrice < 0.001 Then
            Return 200.0F
        ElseIf fMaxPrice < 0.01 Then
            Return 100.0F
        ElseIf fMaxPrice < 0.1 Then
            Return 50.0F
        ElseIf fMaxPrice < 1.0F Then
            Return 25.0F
        ElseIf fMaxPrice < 5.0F Then
            Return 10.0F
        ElseIf fMaxPrice < 10.0F Then
            Return 3.0F
        Else
            Return 1.5F
        End If

    End Function

    ' NOTES:	Returns whether this quote is empty
    Public Function IsEmpty(ByVal _
            nPriceType As enuPriceType) As Boolean

        Const sProcName As String = "IsEmpty"
        Dim sCallStack As String = String.Empty

        Try

            ' The parameter, not the stored nPriceType field, picks the view to test. Optionable
            ' stats are empty only when the rate and both IV blocks are empty.
            If nPriceType = enuPriceType.enuOptionableStats Then
                Return fIR = 0 AndAlso tIVCalls.IsEmpty() AndAlso tIVPuts.IsEmpty()
            ElseIf nPriceType = enuPriceType.enuOptionQuote Then
                ' Delta, gamma, theta and vega are not tested, so an option quote holding only
                ' those values still counts as empty.
                Return fOpen = 0 And fHigh = 0 And fLow = 0 And fClose = 0 And fVolume = 0 And fOpenInt = 0 And fIV = 0 And fBid = 0 And fAsk = 0
            Else
                ' Every other type tests only the five OHLCV fields.
                Return fOpen = 0 And fHigh = 0 And fLow = 0 And fClose = 0 And fVolume = 0
            End If

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Function

    '**********************************************************************************************
    ' Naming note:
    '	FromBinary store value from the file/buffer into the VB variables
    '	ToBinary stores value from VB variable into the file/buffer
    Public Sub FromBinary(ByVal _
            oBin As BinaryReader, _
        ByVal nPriceType As enuPriceType)

        Const sProcName As String = "FromBinary"
        Dim sCallStack As String = String.Empty

        Try
            ' The type is stored before reading, so later calls to CompareTo and ToString use the
            ' view that matches what was read.
            Me.nPriceType = nPriceType

            Select Case nPriceType
                Case enuPriceType.enuClose
                    ' A close-only record holds one Single. Open, high and low are copied from it
                    ' so that the price checks see a flat bar, and fVolume keeps its prior value.
                    Me.fClose = oBin.ReadSingle
                    Me.fOpen = Me.fClose
                    Me.fHigh = Me.fClose
                    Me.fLow = Me.fClose

                Case enuPriceType.enuOHLC
                    ' The read order must match ToBinary, and the number of values read must match
                    ' the byte count in Size.
                    Me.fOpen = oBin.ReadSingle
                    Me.fHigh = oBin.ReadSingle
                    Me.fLow = oBin.ReadSingle
                    Me.fClose = oBin.ReadSingle
                    Me.fVolume = oBin.ReadSingle

                Case enuPriceType.enuOptionableStats
                    Me.fIR = oBin.ReadSingle
                    ' The IV blocks are read after the rate, calls first and then puts; Size
                    ' counts each block with TypeIVParams.Size().
                    Me.tIVCalls.FromBinary(oBin)
                    Me.tIVPuts.FromBinary(oBin)

                Case enuPriceType.enuOptionQuote
                    ' Note: this could be more efficient if we just read all of it
                    '       at once and then parse it
                    Me.fOpen = oBin.ReadSingle
                    Me.fHigh = oBin.ReadSingle
                    Me.fLow = oBin.ReadSingle
                    Me.fClose = oBin.ReadSingle
                    Me.fVolume = oBin.ReadSingle
                    Me.fOpenInt = oBin.ReadSingle
                    Me.fBid = oBin.ReadSingle
                    Me.fAsk = oBin.ReadSingle
                    Me.fIV = oBin.ReadSingle
                    Me.fDelta = oBin.ReadSingle
                    Me.fGamma = oBin.ReadSingle
                    Me.fTheta = oBin.ReadSingle
                    Me.fVega = oBin.ReadSingle

                Case Else
                    ' The exception is raised inside the Try, so it passes through the same filter
                    ' as a failed read.
                    Throw New ApplicationException("Invalid price type value: " & CInt(nPriceType))

            End Select

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Sub

    Public Sub ToBinary(ByVal _
            oBin As BinaryWriter, _
        ByVal nPriceType As enuPriceType)

        Const sProcName As String = "ToBinary"
        Dim sCallStack As String = String.Empty

        Try
            ' The record type is not part of the stream, so the reader must already know it to
            ' call FromBinary with the same value.
            Me.nPriceType = nPriceType

            Select Case nPriceType
                Case enuPriceType.enuClose
                    ' Only close is written, so open, high, low and volume are lost; FromBinary
                    ' rebuilds open, high and low as copies of close.
                    oBin.Write(Me.fClose)

                Case enuPriceType.enuOHLC
                    oBin.Write(Me.fOpen)
                    oBin.Write(Me.fHigh)
                    oBin.Write(Me.fLow)
                    oBin.Write(Me.fClose)
                    oBin.Write(Me.fVolume)

                Case enuPriceType.enuOptionableStats
                    oBin.Write(Me.fIR)
                    Me.tIVCalls.ToBinary(oBin)
                    Me.tIVPuts.ToBinary(oBin)

                Case enuPriceType.enuOptionQuote
                    oBin.Write(Me.fOpen)
                    oBin.Write(Me.fHigh)
                    oBin.Write(Me.fLow)
                    oBin.Write(Me.fClose)
                    oBin.Write(Me.fVolume)
                    oBin.Write(Me.fOpenInt)
                    oBin.Write(Me.fBid)
                    oBin.Write(Me.fAsk)
                    oBin.Write(Me.fIV)
                    oBin.Write(Me.fDelta)
                    oBin.Write(Me.fGamma)
                    oBin.Write(Me.fTheta)
                    oBin.Write(Me.fVega)

                Case Else
                    Throw New ApplicationException("Invalid price type value: " & CInt(nPriceType))

            End Select

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Sub

    '**********************************************************************************************
    ' Note: a function like this is needed instead of using LenB(tQuote) because of strucure
    '       alignments in memory imposed by VB and .NET that could leave the total memory
    '       occupied by tQuote larger then the actual amount of data written to disk.
    Public Shared Function Size(ByVal _
            nPriceType As enuPriceType) _
        As Integer

        Const sProcName As String = "Size"
        Dim sCallStack As String = String.Empty
        ' sTemp is used only for Len, which gives 4 bytes for a Single.
        Dim sTemp As Single

        Try

            ' The results are close 4 bytes, OHLC 20, option quote 52, and optionable stats 4 plus
            ' two IV blocks.
            Select Case nPriceType
                Case enuPriceType.enuClose
                    Return (1 * Len(sTemp))

                Case enuPriceType.enuOHLC
                    Return (5 * Len(sTemp))

                Case enuPriceType.enuOptionableStats
                    Return Len(sTemp) + (2 * TypeIVParams.Size())

                Case enuPriceType.enuOptionQuote
                    Return (13 * Len(sTemp))

                Case Else
                    Throw New ApplicationException("Invalid price type value: " & CInt(nPriceType))

            End Select

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Function

    Public Function CompareTo(ByVal _
            tQuote As TypeQuote, ByVal _
            nDecimals As Integer, ByVal _
            nShares As Integer) As Integer

        Const sProcName As String = "CompareTo"
        Dim sCallStack As String = String.Empty
        Dim nCompare As Integer

        Try

            ' Fields are compared in a fixed order and the first difference decides, so open
            ' outranks every later field. The type stored in Me, not in tQuote, picks the fields.
            ' Prices are rounded to nDecimals first, so with 2 decimals 1.234 and 1.231 compare
            ' equal.
            If nPriceType = enuPriceType.enuOptionableStats Then
                nCompare = Math.Round(Me.fIR, nDecimals).CompareTo(Math.Round(tQuote.fIR, nDecimals))
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Me.tIVCalls.CompareTo(tQuote.tIVCalls, nDecimals)
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Me.tIVPuts.CompareTo(tQuote.tIVPuts, nDecimals)
                If nCompare <> 0 Then
                    Return nCompare
                End If

            Else
                nCompare = Math.Round(Me.fOpen, nDecimals).CompareTo(Math.Round(tQuote.fOpen, nDecimals))
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Math.Round(Me.fHigh, nDecimals).CompareTo(Math.Round(tQuote.fHigh, nDecimals))
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Math.Round(Me.fLow, nDecimals).CompareTo(Math.Round(tQuote.fLow, nDecimals))
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Math.Round(Me.fClose, nDecimals).CompareTo(Math.Round(tQuote.fClose, nDecimals))
                If nCompare <> 0 Then
                    Return nCompare
                End If

                ' Volume is compared in units of nShares, rounded to a whole number by CLng with
                ' round-half-to-even. For example, with nShares 100 the volumes 1150 and 1250 both
                ' become 12 and compare equal; nShares must be non-zero.
                nCompare = CLng(CSng(Me.fVolume / nShares)).CompareTo(CLng(CSng(tQuote.fVolume / nShares)))
                If nCompare <> 0 Then
                    Return nCompare
                End If

                ' The option-quote fields are compared only when every earlier field ties; open
                ' interest is rounded to nDecimals like the prices.
                If nPriceType = enuPriceType.enuOptionQuote Then
                    nCompare = Math.Round(Me.fOpenInt, nDecimals).CompareTo(Math.Round(tQuote.fOpenInt, nDecimals))
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Math.Round(Me.fBid, nDecimals).CompareTo(Math.Round(tQuote.fBid, nDecimals))
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Math.Round(Me.fAsk, nDecimals).CompareTo(Math.Round(tQuote.fAsk, nDecimals))
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Math.Round(Me.fIV, nDecimals).CompareTo(Math.Round(tQuote.fIV, nDecimals))
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Math.Round(Me.fDelta, nDecimals).CompareTo(Math.Round(tQuote.fDelta, nDecimals))
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Math.Round(Me.fGamma, nDecimals).CompareTo(Math.Round(tQuote.fGamma, nDecimals))
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Math.Round(Me.fTheta, nDecimals).CompareTo(Math.Round(tQuote.fTheta, nDecimals))
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Math.Round(Me.fVega, nDecimals).CompareTo(Math.Round(tQuote.fVega, nDecimals))
                    If nCompare <> 0 Then
                        Return nCompare
                    End If
                End If
            End If

            ' All compared fields match after rounding; fields outside the current view are
            ' ignored.
            Return 0

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Function

    Public Function CompareTo(ByVal _
            obj As Object) As Integer Implements IComparable.CompareTo

        Const sProcName As String = "CompareTo"
        Dim sCallStack As String = String.Empty
        Dim tQuote As TypeQuote
        Dim nCompare As Integer

        Try

            ' obj must be a boxed TypeQuote for this cast to succeed.
            tQuote = CType(obj, TypeQuote)

            ' The field order is the same as in the overload above, but exact Single values are
            ' compared with no rounding or share scaling. Two quotes that tie under that overload
            ' can therefore differ here.
            If nPriceType = enuPriceType.enuOptionableStats Then
                nCompare = Me.fIR.CompareTo(tQuote.fIR)
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Me.tIVCalls.CompareTo(tQuote.tIVCalls)
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Me.tIVPuts.CompareTo(tQuote.tIVPuts)
                If nCompare <> 0 Then
                    Return nCompare
                End If
            Else
                nCompare = Me.fOpen.CompareTo(tQuote.fOpen)
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Me.fHigh.CompareTo(tQuote.fHigh)
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Me.fLow.CompareTo(tQuote.fLow)
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Me.fClose.CompareTo(tQuote.fClose)
                If nCompare <> 0 Then
                    Return nCompare
                End If

                nCompare = Me.fVolume.CompareTo(tQuote.fVolume)
                If nCompare <> 0 Then
                    Return nCompare
                End If

                If nPriceType = enuPriceType.enuOptionQuote Then
                    nCompare = Me.fOpenInt.CompareTo(tQuote.fOpenInt)
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Me.fBid.CompareTo(tQuote.fBid)
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Me.fAsk.CompareTo(tQuote.fAsk)
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Me.fIV.CompareTo(tQuote.fIV)
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Me.fDelta.CompareTo(tQuote.fDelta)
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Me.fGamma.CompareTo(tQuote.fGamma)
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Me.fTheta.CompareTo(tQuote.fTheta)
                    If nCompare <> 0 Then
                        Return nCompare
                    End If

                    nCompare = Me.fVega.CompareTo(tQuote.fVega)
                    If nCompare <> 0 Then
                        Return nCompare
                    End If
                End If
            End If

            ' Every field of the current view is exactly equal.
            Return 0

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Function

    Public Overrides Function ToString() As String

        Const sProcName As String = "ToString"
        Dim sCallStack As String = String.Empty

        Try

            ' The output depends on the stored nPriceType. The optionable-stats text shows only
            ' the two IV blocks and not fIR. The Else branch covers close-only and OHLC records
            ' alike, each value in the general "G" format.
            Select Case nPriceType
                Case enuPriceType.enuOptionableStats
                    Return String.Format("IVC={0},IVP={1}", tIVCalls.ToString, tIVPuts.ToString)

                Case enuPriceType.enuOptionQuote
                    Return String.Format("O={0},H={1},L={2},C={3},V={4},OI={5},Bid={6},Ask={7},IV={8},Delta={9},Gamma={10},Theta={11},Vega={12}", _
                                Format(fOpen, "G"), Format(fHigh, "G"), Format(fLow, "G"), Format(fClose, "G"), Format(fVolume, "G"), Format(fOpenInt, "G"), _
                                Format(fBid, "G"), Format(fAsk, "G"), Format(fIV, "G"), Format(fDelta, "G"), _
                                Format(fGamma, "G"), Format(fTheta, "G"), Format(fVega, "G"))

                Case Else
                    Return String.Format("O={0},H={1},L={2},C={3},V={4}", _
                                Format(fOpen, "G"), Format(fHigh, "G"), Format(fLow, "G"), Format(fClose, "G"), Format(fVolume, "G"))
            End Select

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCallStack)
            ' After a filtered exception the function returns Nothing instead of text.
            LogError(e, Err.Number, Err.Description, _
                    e.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sCallStack, False)

        End Try

    End Function

End Structure

#End Region
