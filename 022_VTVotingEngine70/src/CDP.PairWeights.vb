' Holds the two legs of a pair, their weights and a per-record ratio array, and works out each
' leg's weight for a given record. When mbPairTrader is set, a stored weight of exactly 1 passes
' through, and any other weight is replaced by the negated ratio at that record. Otherwise the
' stored weight is returned unchanged. SetArrPairRatio swaps the ratio array under the writer lock
' that the weight and ratio getters read from. Each getter logs any exception its filter accepts
' and then falls through, returning the type's default value (Nothing or 0).
Option Strict Off
Option Explicit On

Imports VTBase70

Imports VT7.VTDAO70
Imports VTBase70.CTMSeries
Imports VTBase70.CTotalTechServerControls
Imports VTBase70.CVTMath
Imports VTBase70.CTradingStopsLibrary
Imports VTBase70.STypes

Partial Public Class CDP
	Inherits VTBase70.COTDPBase

    Private f As Integer
    ''' <summary>
    ''' First leg of the pair; the setter assigns moDp1 directly with no lock or logging.
    ''' </summary>
    Public Overrides Property PairDP1() As IOTDP
        Get
            Dim scope As String = String.Empty
            Try
                Return moDp1
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), scope)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + scope, False)
            End Try
        End Get
        Set(value As IOTDP)
            moDp1 = value
        End Set
    End Property
    Public Overrides Property PairDP2() As IOTDP
        Get
            Dim scope As String = String.Empty
            Try
                Return moDP2
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), scope)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + scope, False)
            End Try
        End Get
        Set(value As IOTDP)
            moDP2 = value
        End Set
    End Property
    ''' <summary>
    ''' Reads one record from a price array, returning 0 when the array is Nothing or has no element
    ''' at nRec; for example, length 4 with nRec 4 gives 0.
    ''' </summary>
    Private Function GetSpreadSymbolPrice(afValues As Single(), nRec As Integer) As Single
        Dim fReturn As Single = 0

        If (afValues IsNot Nothing) AndAlso (afValues.Length > nRec) Then
            fReturn = afValues(nRec)
        End If

        Return fReturn

    End Function
	''' <summary>
	''' Price of the second leg for the requested price type and date, taken through
	''' GetSpreadSymbolPriceDate on moDP2; a logged exception makes it return 0.
	''' </summary>
	Public Overrides ReadOnly Property PairPrice2(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Dim scope As String = String.Empty
            Try

                Return GetSpreadSymbolPriceDate(moDP2, nPriceType, dDate)

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), scope)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + scope, False)
            End Try
        End Get
	End Property

    ''' <summary>
    ''' Raw stored weight of the first leg, without the ratio substitution that PairWeight1 applies
    ''' in pair-trader mode.
    ''' </summary>
    Public Property RightEdgePairWeight1 As Single
        Get
            Dim scope As String = String.Empty
            Try
                Return mfPairWt1
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), scope)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + scope, False)
            End Try
        End Get
        Set(value As Single)
            mfPairWt1 = value
        End Set
    End Property

    Public Property RightEdgePairWeight2 As Single
        Get
            Dim scope As String = String.Empty
            Try
                Return mfPairWt2
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), scope)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + scope, False)
            End Try
        End Get
        Set(value As Single)
            mfPairWt2 = value
        End Set
    End Property

    ''' <summary>
    ''' With mbPairTrader True and mfPairWt1 = 0.5, a ratio of 1.25 at record 3 gives -1.25. A
    ''' record past the end of the array, or no array at all, gives 0. With mbPairTrader False the
    ''' stored 0.5 is returned for every record.
    ''' </summary>
    Public Overrides ReadOnly Property PairWeight1(nRec As Integer) As Single
        Get
            Dim scope As String = String.Empty
            Try
                If mbPairTrader Then
                    If mfPairWt1 = 1 Then
                        Return 1
                    Else
                        Return If((mafRatios Is Nothing) OrElse (mafRatios.Length <= nRec), 0, (-mafRatios(nRec)))
                    End If
                Else
                    Return mfPairWt1
                End If
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), scope)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + scope, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Same rule as PairWeight1 but keyed on mfPairWt2. It reads the same mafRatios array, so when
    ''' neither stored weight is 1 both legs get the same negated ratio.
    ''' </summary>
    Public Overrides ReadOnly Property PairWeight2(nRec As Integer) As Single
        Get
            Dim scope As String = String.Empty
            Try
                If mbPairTrader Then
                    If mfPairWt2 = 1 Then
                        Return 1
                    Else
                        Return If((mafRatios Is Nothing) OrElse (mafRatios.Length <= nRec), 0, (-mafRatios(nRec)))
                    End If
                Else
                    Return mfPairWt2
                End If
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), scope)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + scope, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' The array reference itself is stored, so the caller's later edits to its elements are seen
    ''' by the weight and ratio getters.
    ''' </summary>
    Public Sub SetArrPairRatio(ByRef afRatio() As Single)
        Dim scope As String = String.Empty
        Try
            ' The lock is taken before the inner Try, so the Finally only releases a lock that was
            ' actually acquired; a timeout goes straight to the outer handler.
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                mafRatios = afRatio
                ' Flags that the ratios changed, for whatever in the class checks mbDirty.
                mbDirty = True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), scope)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + scope, False)
        End Try

    End Sub

    Public ReadOnly Property PriceRatio(nRec As Integer) As Single
        Get
            Dim scope As String = String.Empty
            Try
                ' Length < nRec + 1 is the same bound as in the weight getters. For example, with
                ' length 3, record 3 gives 0 while record 2 returns mafRatios(2) unnegated.
                If ((mafRatios Is Nothing) OrElse (mafRatios.Length < (nRec + 1))) Then
                    Return 0
                Else
                    Return mafRatios(nRec)
                End If

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), scope)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + scope, False)
            End Try
        End Get
    End Property


End Class
