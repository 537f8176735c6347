' Stores one symbol's bar series (date, time bucket ordinal, open, high, low, close, volume, open
' interest) in parallel arrays, lets callers append a bar or refresh the latest one, registers
' calculations against the series, and hands out copies of each array. The arrays, the record
' count and the calculation list are shared state guarded by one ReaderWriterLock: AddBar and
' AddCalculation take the writer side and the array getters and CalculationExist take the reader
' side. Conversions between dates and time bucket ordinals go through the cached trade period when
' periodicity and compression match, and otherwise through the data point manager. Every member
' except the InitialSize setter runs inside a Try whose filter may log the exception and fall out,
' leaving the caller the type's default value. A bar can only be refreshed after a bar with the
' same ordinal has been appended.
Option Strict Off
Option Explicit On

Imports VTLanguage70
Imports VTDataStoreAPI70
Imports VTBase70
Imports VTIndicators70
Imports System.Threading
Imports System.Runtime.InteropServices

<ComClass("C07A0369-A0B3-4474-86E9-40CE7AC53B06", "B5F0F5E3-7A5E-4A27-8F68-23E82FA7C45E")>
Partial Public Class CDP
    Inherits COTDPBase
    Implements IDisposable

    ''' <summary>
    ''' One second expressed as a fraction of a day, since a day has 86400 seconds.
    ''' </summary>
    Private Const DATE_SECOND As Double = (1 / 86400)
    ''' <summary>
    ''' Half a second as a fraction of a day (1 / 172800 = 0.5 / 86400).
    ''' </summary>
    Private Const DATE_EPSILON As Double = (1 / 172800)
#Disable Warning BC42105 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?
#Disable Warning BC42105 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?
    Private Const RANGELIMIT As Single = 0.5
    ''' <summary>
    ''' Milliseconds that each lock acquisition waits; if the lock is not granted in time
    ''' ReaderWriterLock throws instead of blocking forever.
    ''' </summary>
    Private Const TIMEOUT As Integer = 10000
    Private Const SPREAD_OP_NONE = 0
    Private Const SPREAD_OP_ADDAB = 1
    Private Const SPREAD_OP_SUBAB = 2
    Private Const SPREAD_OP_SUBBA = 3
    Private Const SPREAD_OP_MULTAB = 4
    Private Const SPREAD_OP_DIVAB = 5
    Private Const SPREAD_OP_DIVBA = 6

    Private Const DEF_CC_DP_SIZE As Integer = 200

    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    ''' <summary>
    ''' Chooses where TickSize comes from: commodity, forex and bond symbols use mdTickSize, all
    ''' other types ask moTradePeriodPC.
    ''' </summary>
    Private mnSymbolType As enuSymbolType
    Private mdTickSize As Double
    Private msName As String
    Private msGroup As String
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    ''' <summary>
    ''' Trade period for this series' own periodicity and compression; the conversion methods and
    ''' TradePeriod reuse it when the requested pair matches, and supply its Symbol, Country and
    ''' Exchange when asking the manager for another period.
    ''' </summary>
    Private moTradePeriodPC As INSTradePeriodPC
    ''' <summary>
    ''' Manager used to look up trade periods whose periodicity or compression differ from the
    ''' cached one.
    ''' </summary>
    Private moDPMgr As IOTDPMgr
    Private moCOTCmdtyData As CCOTCommodityDataBase
    Private moSeasonalityData As CSeasonalityBase
    Private moProfitData As IProfitData
    Private moOptionData As IOptionable
    Private mbOHLC As Boolean = True
    Private mbOHLCCalculated As Boolean
    ''' <summary>
    ''' Raised by UpdateCOTData once new commodity data has been stored in moCOTCmdtyData.
    ''' </summary>
    Private mbCOTUpdate As Boolean
    ''' <summary>
    ''' Capacity requested from ResizeArrays when AddBar appends while no records exist; default
    ''' 100.
    ''' </summary>
    Private mnInitialSize As Integer = 100
    ''' <summary>
    ''' AddBar and AddCalculation take the writer side; the Arr getters, ArrPairRatio and
    ''' CalculationExist take the reader side. The ATR members and UpdateCOTData do not take it
    ''' here.
    ''' </summary>
    Private moDataLock As ReaderWriterLock = New ReaderWriterLock() 'SYNCHRONIZATION LOCK FOR UPDATE AND GET CRITICAL SECTION


    ''' <summary>
    ''' Number of bars stored; valid entries in every parallel array sit at indexes 0 to mlNumRec -
    ''' 1, and the last bar is at mlNumRec - 1.
    ''' </summary>
    Private mlNumRec As Integer
    ''' <summary>
    ''' The per-bar arrays are indexed together. AddBar checks capacity only against madDate and
    ''' then writes into all of them at the same index, so it relies on every array having at least
    ''' madDate's length.
    ''' </summary>
    Private mafOpen As Single()
    Private mafHigh As Single()
    Private mafLow As Single()
    Private mafClose As Single()
    Private mafVolume As Single()
    Private madDate As Date()
    Private mafOpenInt As Single()
    ''' <summary>
    ''' Time bucket ordinal of each bar; AddBar compares the last entry with the incoming ordinal to
    ''' decide whether an update applies.
    ''' </summary>
    Private malTBO As Integer()
    Private mbDirty As Boolean
    ''' <summary>
    ''' Calculations keyed by their UniqueID, so at most one calculation is held per identifier;
    ''' CalculationExist looks keys up here.
    ''' </summary>
    Private mcolCalculations As SortedList = New SortedList()
    Private moDp1 As IOTDP
    Private moDP2 As IOTDP
    Private mfPairWt1 As Single
    Private mfPairWt2 As Single
    ''' <summary>
    ''' Array returned, as a copy, by ArrPairRatio.
    ''' </summary>
    Private mafRatios As Single()
    Private mnSpreadoperator As enuSpreadOperation
    Private mbPairTrader As Boolean
    Private mcolChildDPs As Dictionary(Of String, CDP)
#Enable Warning BC42105 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?
#Enable Warning BC42105 ' Function doesn't return a value on all code paths. Are you missing a 'Return' statement?

    ''' <summary>
    ''' Only swaps in the new commodity data reference and sets the update flag; no lock is taken,
    ''' and nothing is recalculated here.
    ''' </summary>
    Public Overrides Sub UpdateCOTData(oCOTData As VTBase70.CCOTCommodityDataBase)
        'IMPLEMENTED UPDATES THE COMMODITY DATA
        Dim sSource As String = String.Empty
        Try
            moCOTCmdtyData = oCOTData
            mbCOTUpdate = True
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Sub

    ''' <summary>
    ''' Appends a bar, or when bLastBar is set overwrites the prices of the newest bar, all under
    ''' the writer lock. Date and ordinal change only on an append; an update keeps the stored date
    ''' and ordinal and replaces open, high, low, close, volume and open interest.
    ''' </summary>
    Public Overrides Sub AddBar(dDate As Date, lTBO As Integer, fOpen As Single, fHigh As Single, fLow As Single, fClose As Single, fVolume As Single, fOpenInt As Single, bLastBar As Boolean)
        Dim sSource As String = String.Empty
        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' With mlNumRec at 0 this creates an empty array (upper bound -1), so the ordinal
                ' array is never Nothing when indexed below.
                If malTBO Is Nothing Then ReDim malTBO(mlNumRec - 1)

                ' An update is dropped silently when there are no bars yet or when the newest bar
                ' has a different ordinal. Exit Sub still passes through the Finally, so the
                ' writer lock is released.
                If bLastBar Then 'UPDATE NO ADD 
                    If mlNumRec = 0 Then Exit Sub 'DON'T UPDATE IF NO RECORDS
                    ' Example: last stored ordinal 500 and lTBO 501 with bLastBar True means
                    ' nothing changes; the caller must append 501 first with bLastBar False.
                    If malTBO(mlNumRec - 1) <> lTBO Then Exit Sub
                Else
                    ''MAKE SURE WE HAVE SPACE --- INITIALIZED WITH mnInitialSize AS SHOULD HAVE DONE IN CONSTRUCTOR

                    If mlNumRec > 0 Then
                        ' Grows only when the next index would fall past the end. With 100 slots
                        ' (upper bound 99) and mlNumRec = 100, 100 > 99, so ResizeArrays is called
                        ' with 132; with mlNumRec = 50 no resize happens.
                        If mlNumRec > UBound(madDate) Then
                            ResizeArrays(True, mlNumRec + 32)
                        End If
                    Else
                        ' Every append made while the count is 0 goes through here, so InitialSize
                        ' only matters for the first bar of a series.
                        ResizeArrays(False, mnInitialSize)
                    End If

                    ' The count is raised before writing, so mlNumRec - 1 below is the new bar's
                    ' index on an append and the existing last index on an update.
                    mlNumRec += 1
                    malTBO(mlNumRec - 1) = lTBO
                    madDate(mlNumRec - 1) = dDate
                End If

                'UPDATE THE EXISTING VALUES
                mafOpen(mlNumRec - 1) = fOpen
                ' Together with the open value written just above, these writes serve both paths:
                ' a fresh slot after an append, or the newest bar's slot on a matching update.
                mafHigh(mlNumRec - 1) = fHigh
                mafLow(mlNumRec - 1) = fLow
                mafClose(mlNumRec - 1) = fClose
                mafVolume(mlNumRec - 1) = fVolume
                mafOpenInt(mlNumRec - 1) = fOpenInt
            Finally
                ' The lock is acquired before this inner Try, so Release runs only when
                ' acquisition succeeded; a timeout goes straight to the outer Catch without
                ' releasing a lock it never held.
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            ' When the filter accepts an exception it is logged here with the filter's source text
            ' appended, and the bar is neither added nor retried. Exceptions the filter rejects
            ' propagate to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Sub


    ''' <summary>
    ''' Registers a calculation and runs it once straight away over the series, both under the
    ''' writer lock.
    ''' </summary>
    Public Overrides Sub AddCalculation(oCalculation As CCalculationsBase)
        Dim sSource As String = String.Empty
        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' SortedList.Add throws on a key that is already present, so a second calculation
                ' with the same UniqueID is rejected before Calculate runs and the stored one
                ' stays in place.
                mcolCalculations.Add(oCalculation.UniqueID, oCalculation)

                ' Calculate runs while the writer lock is held. ReaderWriterLock lets the owning
                ' thread also take the reader lock, so array getters called back on this thread do
                ' not block, but other threads wait until it finishes.
                oCalculation.Calculate(Me, 0)
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Sub

    ''' <summary>
    ''' Returns a copy of the close array under the reader lock, or Nothing when no bars were ever
    ''' allocated.
    ''' </summary>
    Public Overrides Function ArrClose() As Single()
        Dim sSource As String = String.Empty
        Try
            ' Acquisition sits outside the inner Try so that the Finally never releases a reader
            ' lock this thread did not obtain.
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafClose Is Nothing Then
                    Return Nothing
                Else
                    ' Array.Clone makes a new array of the same length, so callers can change it
                    ' freely without touching stored bars. Its length can exceed mlNumRec because
                    ' AddBar grows ahead, so only the first mlNumRec entries are bars.
                    Return mafClose.Clone
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Function

    ''' <summary>
    ''' Copy of mafRatios taken under the reader lock; Nothing when the ratio array has not been
    ''' created.
    ''' </summary>
    Public Overrides Function ArrPairRatio() As Single()
        Dim sSource As String = String.Empty
        Try
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafRatios Is Nothing Then
                    Return Nothing
                Else
                    Return mafRatios.Clone
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try

    End Function

    ''' <summary>
    ''' Same copy pattern for bar dates; slots past mlNumRec hold the default date.
    ''' </summary>
    Public Overrides Function ArrDate() As Date()
        Dim sSource As String = String.Empty
        Try
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If madDate Is Nothing Then
                    Return Nothing
                Else
                    Return madDate.Clone
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Function

    Public Overrides Function ArrHigh() As Single()
        Dim sSource As String = String.Empty
        Try
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafHigh Is Nothing Then
                    Return Nothing
                Else
                    Return mafHigh.Clone
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Function

    Public Overrides Function ArrLow() As Single()
        Dim sSource As String = String.Empty
        Try
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafLow Is Nothing Then
                    Return Nothing
                Else
                    Return mafLow.Clone
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Function

    Public Overrides Function ArrOpen() As Single()
        Dim sSource As String = String.Empty
        Try
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafOpen Is Nothing Then
                    Return Nothing
                Else
                    Return mafOpen.Clone
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Function

    ''' <summary>
    ''' Copy of open interest values with the same lock and Nothing handling as the other array
    ''' getters.
    ''' </summary>
    Public Overrides ReadOnly Property ArrOpenInt() As Single()
        Get
            Dim sSource As String = String.Empty
            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    If mafOpenInt Is Nothing Then
                        Return Nothing
                    Else
                        Return mafOpenInt.Clone
                    End If
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Copy of the ordinals; AddBar may already have created this as an empty array, in which case
    ''' a zero-length copy comes back instead of Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property ArrTBO() As Integer()
        Get
            Dim sSource As String = String.Empty
            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    If malTBO Is Nothing Then
                        Return Nothing
                    Else
                        Return malTBO.Clone
                    End If
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

            End Try
        End Get
    End Property

    Public Overrides Function ArrVolume() As Single()
        Dim sSource As String = String.Empty
        Try
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafVolume Is Nothing Then
                    Return Nothing
                Else
                    Return mafVolume.Clone
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Function
    ''' <summary>
    ''' Default property, so indexing the object directly gives this value: the short-term
    ''' volatility calculation with parameter 14, read at record nRec. No data lock is taken here.
    ''' </summary>
    Default Public Overrides ReadOnly Property ATR(ByVal nRec As Integer) As Single
        Get
            Dim sSource As String = String.Empty
            Try
                ' The parameter array is built fresh on each call, so each read goes through
                ' GetDPCalculation to find or create the matching calculation.
                Dim oATR = GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeVolatility, enuTerm.enuTermShort, New Single() {14})
                Return oATR.SingleData(0, nRec)
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Whole output series of the same 14-parameter volatility calculation that ATR indexes into.
    ''' </summary>
    Public ReadOnly Property ArrATR() As Single()
        Get
            Dim sSource As String = String.Empty
            Try
                Dim oATR = GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeVolatility, enuTerm.enuTermShort, New Single() {14})
                Return oATR.ArraySingleData(0)
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Same as ATR but with a caller-chosen period count, e.g. lPeriods 20 asks for the volatility
    ''' calculation built with parameter 20.
    ''' </summary>
    Public Overrides ReadOnly Property ATREx(ByVal nRec As Integer, ByVal lPeriods As Integer) As Single
        Get
            Dim sSource As String = String.Empty
            Try
                ' The integer period is widened to Single to fit the calculation's parameter
                ' array.
                Dim oATR = GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeVolatility, enuTerm.enuTermShort, New Single() {lPeriods})
                Return oATR.SingleData(0, nRec)
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' True when a calculation with this UniqueID has been added; checked under the reader lock so
    ''' it cannot see the list mid-Add.
    ''' </summary>
    Public Overrides Function CalculationExist(ByVal sIdentifier As String) As Boolean
        Dim sSource As String = String.Empty
        Try
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                Return mcolCalculations.ContainsKey(sIdentifier)
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Function

    Public Overrides ReadOnly Property Compression() As Short
        Get
            Dim sSource As String = String.Empty
            Try
                Return mnCompression
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

            End Try
        End Get
    End Property

  

    ''' <summary>
    ''' Commodity, forex and bond symbols return the stored tick size; every other symbol type
    ''' defers to the cached trade period.
    ''' </summary>
    Public Overrides ReadOnly Property TickSize() As Double
        Get
            Dim sSource As String = String.Empty
            Try
                'CHANGE MADE ON 09/05/2020 PREVIOUSLY ONLY COMM WAS ADDED BUT
                'BNDS WERE INACCURATELY SNAPPED IN OTAWTDILoader
                Select Case mnSymbolType
                    Case enuSymbolType.enuSymbolTypeCommodity, enuSymbolType.enuSymbolTypeForex, enuSymbolType.enuSymbolTypeBond
                        Return mdTickSize
                    Case Else
                        ' Depends on moTradePeriodPC being set; if it is Nothing the resulting
                        ' exception goes to the filter and may end in a logged default of 0.
                        Return moTradePeriodPC.TickSize
                End Select
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Setter has no guard or lock; a new value only affects the next append made while the record
    ''' count is 0.
    ''' </summary>
    Public Overrides Property InitialSize() As Integer
        Get
            Dim sSource As String = String.Empty
            Try
                Return mnInitialSize
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

            End Try
        End Get
        Set(Value As Integer)
            mnInitialSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Resolves the trade period for the requested periodicity and compression, then lets it turn
    ''' the date into an ordinal.
    ''' </summary>
    Public Overrides Function ConvertDateToTBO(dDate As Date, nPeriodicity As enuPeriodicity, nCompression As Short) As Integer
        'CONVERTS A DATE GIVEN IN DATE TO THE TIME BUCKET ORDINAL
        Dim sSource As String = String.Empty
        Try
            Dim oPeriod As INSTradePeriodPC


            ' Invalid and NoChange both mean this series' own periodicity; compression has no such
            ' substitution and is always compared as given.
            If nPeriodicity = enuPeriodicity.enuPeriodInvalid Or nPeriodicity = enuPeriodicity.enuPeriodNoChange Then
                nPeriodicity = mnPeriodicity
            End If
            With moTradePeriodPC
                ' Example: cached period daily with compression 1; a daily 1 request reuses it,
                ' while weekly 1 or daily 5 asks the manager for the symbol, country and exchange
                ' of the cached period.
                If .Periodicity = nPeriodicity And .Compression = nCompression Then
                    oPeriod = moTradePeriodPC
                Else
                    oPeriod = moDPMgr.GetTradePeriod(.Symbol, .Country, .Exchange, nPeriodicity, nCompression)
                End If
            End With
            Return oPeriod.ConvertDateToTBO(dDate)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Function

    ''' <summary>
    ''' Mirror of ConvertDateToTBO with the same periodicity fallback and period lookup, converting
    ''' an ordinal back to a date.
    ''' </summary>
    Public Overrides Function ConvertTBOToDate(lTBO As Integer, nPeriodicity As enuPeriodicity, nCompression As Short) As Date
        'CONVERTS A BUCKET ORDINAL TO A DATE
        Dim sSource As String = String.Empty
        Try
            Dim oPeriod As INSTradePeriodPC


            If nPeriodicity = enuPeriodicity.enuPeriodInvalid Or nPeriodicity = enuPeriodicity.enuPeriodNoChange Then
                nPeriodicity = mnPeriodicity
            End If
            With moTradePeriodPC
                If .Periodicity = nPeriodicity And .Compression = nCompression Then
                    oPeriod = moTradePeriodPC
                Else
                    oPeriod = moDPMgr.GetTradePeriod(.Symbol, .Country, .Exchange, nPeriodicity, nCompression)
                End If
            End With

            Return oPeriod.ConvertTBOToDate(lTBO)
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

        End Try
    End Function


    ''' <summary>
    ''' Returns the cached period when both values match and otherwise the manager's period; unlike
    ''' the conversion methods, Invalid or NoChange periodicity is passed through as is rather than
    ''' replaced by the series' own.
    ''' </summary>
    Public Overrides ReadOnly Property TradePeriod(nPeriodicity As enuPeriodicity, nCompression As Short) As INSTradePeriodPC
        'LOOKS IN CACHE FOR IDENTIFIER OTHERWISE LOADS FROM MGR
        Get
            Dim sSource As String = String.Empty
            Try
                With moTradePeriodPC
                    If .Periodicity = nPeriodicity And .Compression = nCompression Then
                        Return moTradePeriodPC
                    Else
                        Return moDPMgr.GetTradePeriod(.Symbol, .Country, .Exchange, nPeriodicity, nCompression)
                    End If
                End With
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Country value stored for this series; the manager lookups above use moTradePeriodPC's
    ''' Country instead.
    ''' </summary>
    Public Overrides ReadOnly Property Country() As String
        Get
            Dim sSource As String = String.Empty
            Try
                Return msCountry
            Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSource, False)

            End Try
        End Get
    End Property

End Class
