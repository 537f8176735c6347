' Holds the data-packet accessors for CDP: the overridden base-class properties and functions that
' read bar arrays, flags and identity fields, and route requests for other data packets and
' calculations. The bar arrays, record count, dirty flag and calculations collection are read
' under the shared moDataLock reader/writer lock, while identity fields set by Initialize are read
' without it. Every member wraps its work in a Try whose exception filter gathers native exception
' details for logging, and the member then returns its type's default value. Initialize must run
' before any call that reaches moDPMgr, because that is where the manager, identity and child
' dictionary are set. GetDPCalculation creates calculation objects by type, keys them by UniqueID,
' and reuses or replaces them depending on the COT update flag.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Threading
Imports VB = Microsoft.VisualBasic
Imports VT70 = VTBase70
Imports VTIndi70

Partial Public Class CDP
    Inherits VT70.COTDPBase

    Implements IDisposable

    ' data lock timeout, in milliseconds

    '**************************
    ' DP-specific data
    '**************************

    ' flag for OHLC vs CV

    ' class-level access lock

    ' data itself (always add new array members at the end)

    ' dirty flag

    ' calculations collection

    ' dictionary of child DPs (go in here with identifier as key)

#Region " VT70.COTDPBase implementation "
    ''' <summary>
    ''' Reads mbDirty under a reader lock so it is not read while a writer holds moDataLock; if the
    ''' lock times out or the read fails and the filter accepts the exception, the result is False.
    ''' </summary>
    Public Overrides ReadOnly Property Dirty As Boolean
        Get
            Dim bResult As Boolean
            Dim sNativeInfo As String = String.Empty

            Try

                ' The acquire sits outside the inner Try so ReleaseReaderLock only runs once the
                ' lock is actually held; a ReaderWriterLock throws if asked to release a lock the
                ' thread does not hold.
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    bResult = mbDirty
                Finally
                    ' release the reader lock
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Logs the managed stack trace with the native exception details that the filter
                ' placed in sNativeInfo, then falls through and returns the default value.
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            ' Still False here if the exception path was taken.
            Return bResult
        End Get
    End Property

    ''' <summary>
    ''' Reads no lock itself; the work is in CalculateOHLC, which runs on any read while
    ''' mbOHLCCalculated is False, before mbOHLC is returned.
    ''' </summary>
    Public Overrides ReadOnly Property OHLC As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Dim bResult As Boolean

            Try

                ' here we do a special 1-time-only thing
                ' we check, when needed, if we've computed
                ' the OHLC data for this Datapacket
                ' if we haven't, then compute OHLC and reset
                ' member breadth variables
                If mbOHLCCalculated = False Then
                    ' Must come before the read of mbOHLC below so the returned flag reflects the
                    ' computed data rather than its initial value.
                    CalculateOHLC()
                End If

                bResult = mbOHLC

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return bResult
        End Get
    End Property

    ''' <summary>
    ''' Returns the exchange stored by Initialize without taking the data lock; before Initialize it
    ''' is whatever msExchange holds by default.
    ''' </summary>
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Dim sResult As String

            Try

                sResult = msExchange

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return sResult

        End Get
    End Property

    ''' <summary>
    ''' Delegates to FindDate with no lock taken here; on a caught exception the result is the
    ''' Integer default 0.
    ''' </summary>
    Public Overrides Function FindRecordByDate(ByVal dDate As Date) As Integer
        Dim sNativeInfo As String = String.Empty
        Dim lResult As Integer

        Try
            lResult = FindDate(dDate)

        Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

        Return lResult

    End Function

    ''' <summary>
    ''' Same pattern as FindRecordByDate, delegating to FindTBO; a caught failure yields 0.
    ''' </summary>
    Public Overrides Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
        Dim sNativeInfo As String = String.Empty
        Dim lResult As Integer

        Try
            lResult = FindTBO(lTBO)

        Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

        Return lResult

    End Function

    ''' <summary>
    ''' Looks up a calculation in mcolCalculations by its identifier under a reader lock, so the
    ''' lookup cannot overlap GetDPCalculation adding or removing entries under the writer lock.
    ''' </summary>
    Public Overrides Function GetCalculation(ByVal sIdentifier As String) As VT70.CCalculationsBase
        Dim oResult As VT70.CCalculationsBase
        Dim sNativeInfo As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                ' DirectCast needs the stored item to be a CCalculationsBase or derived type; if
                ' the lookup or cast throws and the filter accepts it, Nothing is returned.
                oResult = DirectCast(mcolCalculations.Item(sIdentifier), VT70.CCalculationsBase)
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Chooses among three cases: a timeframe request matching this packet's periodicity and
    ''' compression returns Me; any other timeframe request goes through GetDPExEx with this
    ''' packet's own symbol; any other confirmation type raises an error. For example, a daily
    ''' packet with compression 1 asked for daily/1 returns itself, but asked for weekly/1 it asks
    ''' the manager.
    ''' </summary>
    Public Overrides Function GetDP(ByVal nType As VT70.enuDPConfirmation, ByVal nPeriodicity As VT70.enuPeriodicity, ByVal nCompression As Short) As VT70.CNSDPBase
        Dim oResult As VT70.CNSDPBase
        Dim sNativeInfo As String = String.Empty

        Try

            ' if we're being asked for the live DP then return ourselves
            ' else go refetch the file from disk, via the DP Manager
            If nType = VT70.enuDPConfirmation.enuDPConfirmationTimeFrame AndAlso mnPeriodicity = nPeriodicity AndAlso mnCompression = nCompression Then
                ' No copy is made; the caller receives this same instance.
                oResult = Me
            ElseIf nType = VT70.enuDPConfirmation.enuDPConfirmationTimeFrame Then

                Dim sSymbol As String
                Dim sCountry As String
                Dim sExchange As String
                Dim nSymbolType As VT70.enuSymbolType

                ' The identity fields are copied to locals before the manager call.
                sSymbol = msSymbol
                sCountry = msCountry
                sExchange = msExchange
                nSymbolType = mnSymbolType

                ' get the DP, via the manager
                If Len(sSymbol) > 0 Then
                    ' Passes False for bKeepReference, the same as GetDPEx does.
                    oResult = Me.GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, _
                                         nPeriodicity, nCompression, False)
                Else
                    oResult = Nothing
                End If
            Else
                ' Raises through Err, which throws an exception that reaches the filter below; if
                ' accepted, it is logged and Nothing is returned.
                Err.Raise(-2147467263, , "Intraday log file access not implemented")
            End If

        Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Builds a calculation object from the type, term and parameters, then either returns the
    ''' matching instance already in mcolCalculations or stores the new one. A fresh object is
    ''' always constructed first because its UniqueID, which depends on the settings applied to it,
    ''' is the key.
    ''' </summary>
    Public Overrides Function GetDPCalculation(ByVal nType As VT70.enuDPCalculationType, ByVal nTerm As VT70.enuTerm, ByRef afParam() As Single) As VT70.CCalculationsBase
        Dim oResult As VT70.CCalculationsBase
        Dim sNativeInfo As String = String.Empty

        Try

            ' accquire a writer lock, in case we need to add a new calculation
            ' otherwise we'll end up with concurrency problems.
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' The whole body runs under the writer lock, so the check for an existing key and
                ' the add or replace cannot interleave with another thread doing the same.
                Dim oNewCalc As VT70.CCalculationsBase
                Dim sKey As String
                Dim j As Integer

                ' set calculation type
                Select Case nType
                    Case VT70.enuDPCalculationType.enuDPCalculationTypeVolatility
                        oNewCalc = New VTIndi70.CCalc_DPVolatility
                    Case VT70.enuDPCalculationType.enuDPCalculationTypeTrendLines
                        oNewCalc = New VTIndi70.CCalc_DPTrendLines
                    Case VT70.enuDPCalculationType.enuDPCalculationTypePivotPoints
                        oNewCalc = New VTIndi70.CCalc_DPZigZags
                    Case VT70.enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg
                        oNewCalc = New VTIndi70.CCalc_SimpleMovAvg
                    Case VT70.enuDPCalculationType.enuDPCalculationTypeMedian
                        oNewCalc = New VTIndi70.CCalc_DPMedian
                    Case VT70.enuDPCalculationType.enuDPCalculationTypeCOTNetLongData
                        oNewCalc = New VTIndi70.CCalc_DPCOTData
                    Case VT70.enuDPCalculationType.enuDPCalculationTypePointAndFigure
                        oNewCalc = New VTIndi70.CCalc_PointAndFigure
                    Case VT70.enuDPCalculationType.enuDPCalculationSWLevels
                        oNewCalc = New VTIndi70.CCalc_DPSWLevels
                    Case VT70.enuDPCalculationType.enuDPCalculationEquityCurve
                        oNewCalc = New VTIndi70.CCalc_EquityCurve
                    Case VT70.enuDPCalculationType.enuDPCalculationOptionPLCurve
                        oNewCalc = New VTIndi70.CCalc_OptionP_LCurves
                    Case VT70.enuDPCalculationType.enuDPCalculationWildersPivots
                        oNewCalc = New VTIndi70.CCalc_WildersPivots
                    Case VT70.enuDPCalculationType.enuDPCalculationDynamicTarget
                        oNewCalc = New VTIndi70.CCalc_DynamicTarget
                    Case Else
                        ' error
                        VT70.Log("GetDPCalculation: Unknown calculation type: " & nType)
                        oResult = Nothing
                        ' Exit Function still runs the Finally, so the writer lock is released;
                        ' the function returns Nothing, and mbCOTUpdate is left as it was on this
                        ' path.
                        Exit Function
                End Select

                ' set term
                oNewCalc.Term = nTerm

                ' set user parameters for calculation object
                If Not afParam Is Nothing Then
                    ' Loops over the calculation's own NumParameters, not over afParam's length,
                    ' so afParam must hold at least that many values. For example, with
                    ' NumParameters 3 and a two-element array, j = 2 throws, which goes to the
                    ' filter while the Finally still releases the lock.
                    For j = 0 To oNewCalc.NumParameters - 1
                        ' afParam is only read here, although it is passed ByRef.
                        oNewCalc.ParameterValue(j) = CSng(afParam.GetValue(j))
                    Next j
                End If

                ' get a unique key
                sKey = oNewCalc.UniqueID

                ' As CCOTData changes, we need for all DPs using these calcs
                ' to be recalculated (otherwise, stale data is shown).
                ' We check for COTUpdate, when the COT data has updated then
                ' the DPCalc stored in the cmdty Data object and in the DP
                ' will have the same key, but also has new values, so we
                ' actually need to recreate the Calcs.

                ' if it's not already there, add it
                ' check if COT Update --> Then replace DPCalc
                If mcolCalculations.ContainsKey(sKey) AndAlso Not mbCOTUpdate Then
                    oResult = CType(mcolCalculations.Item(sKey), VT70.CCalculationsBase)

                    ' else if COTUpdate or not contains key --> Add DPCalc
                Else

                    ' After a COT data update the key can match but the stored values are
                    ' outdated, so the old entry is removed first and the fresh object takes its
                    ' key.
                    If mbCOTUpdate Then
                        ' Make sure that the COT Update DPCalc is added new
                        If mcolCalculations.ContainsKey(sKey) Then mcolCalculations.Remove(sKey)
                    End If

                    ' add the new calculation instance
                    AddCalculation(oNewCalc)

                    ' The caller receives the same instance that was passed to AddCalculation.
                    oResult = oNewCalc

                End If

                ' Make sure that next time GetDPCalculation is called, if not a COT
                ' Update, then replace DPCalc
                mbCOTUpdate = False

            Finally
                ' release the writer lock
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

        Return oResult

    End Function

    ''' <summary>
    ''' Asks the DP manager whether the given symbol identity is in the list named "VTFocusList";
    ''' moDPMgr is only set in Initialize, so this needs Initialize to have run first.
    ''' </summary>
    Public Function IsSymbolInVTFocusList(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VT70.enuSymbolType) As Boolean

        Dim sNativeInfo As String = String.Empty
        Dim bResult As Boolean

        Try

            bResult = moDPMgr.InList("VTFocusList", sSymbol, sCountry, sExchange, nSymbolType)

        Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' Forwards to GetDPExEx with bKeepReference False; the result is assigned through the function
    ''' name, so a caught exception leaves it Nothing.
    ''' </summary>
    Public Overrides Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VT70.enuSymbolType, ByVal nPeriodicity As VT70.enuPeriodicity, ByVal nCompression As Short) As VT70.CNSDPBase
        Dim sNativeInfo As String = String.Empty

        Try
            GetDPEx = Me.GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, False)
        Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Passes the request to the DP manager together with this packet's own identity and a flag
    ''' telling whether the request is for that same symbol. For example, "msft" against a stored
    ''' "MSFT" with the same country, exchange and type gives bSameSymbol True, because StrComp with
    ''' vbTextCompare ignores case.
    ''' </summary>
    Public Overrides Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VT70.enuSymbolType, ByVal nPeriodicity As VT70.enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As VT70.CNSDPBase

        Dim sNativeInfo As String = String.Empty
        Dim bSameSymbol As Boolean
        Dim tSymbolLive As VT70.tSymbol

        Try

            ' And, not AndAlso, so all four comparisons are always evaluated; StrComp treats a
            ' Nothing string as empty.
            bSameSymbol = (StrComp(sSymbol, msSymbol, vbTextCompare) = 0) _
                           And (StrComp(sCountry, msCountry, vbTextCompare) = 0) _
                           And (StrComp(sExchange, msExchange, vbTextCompare) = 0) _
                           And (nSymbolType = mnSymbolType)

            ' The live identity is sent in addition to the requested one, so the manager sees both
            ' this packet's symbol and the one being asked for.
            With tSymbolLive
                .sSymbol = msSymbol
                .sCountry = msCountry
                .sExchange = msExchange
                .nSymbolType = mnSymbolType
            End With

            GetDPExEx = moDPMgr.GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, tSymbolLive, _
                                             nPeriodicity, nCompression, bSameSymbol, bKeepReference)

        Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    ''' <summary>
    ''' Stores the identity, tick size, periodicity and compression, and wires the shared
    ''' collaborators. The other members read these fields later without locking, so it must run
    ''' before any of them is used.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VT70.enuSymbolType, ByVal dTickSize As Double, ByVal nPeriodicity As VT70.enuPeriodicity, ByVal nCompression As Short, ByVal oTradePeriod As VT70.INSTradePeriodPC, ByVal oDPMgr As VT70.IOTDPMgr, ByVal oCOTCmdtyData As VT70.CCOTCommodityDataBase, ByVal oSeasonalityData As VT70.CSeasonalityBase)
        Dim sNativeInfo As String = String.Empty

        Try

            ' set properties needed for persisitence
            ' (for an In-memory DP, these will be ignored)
            msSymbol = sSymbol
            msCountry = sCountry
            msExchange = sExchange
            mnSymbolType = nSymbolType
            mdTickSize = dTickSize
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression

            ' Set the tradePeriod PC for a non-time-based DP
            moTradePeriodPC = oTradePeriod
            ' Only non-time-based periodicities link the trade-period object back to this packet;
            ' the assignment above must come first, and a Nothing oTradePeriod on this path makes
            ' SetDP throw.
            If VTUtility70.CPeriod.IsNonTimeBased(nPeriodicity) Then
                moTradePeriodPC.SetDP(Me)
            End If

            ' Every call that reaches the manager (GetDP, GetDPEx, GetDPExEx,
            ' IsSymbolInVTFocusList) depends on this assignment.
            moDPMgr = oDPMgr
            moCOTCmdtyData = oCOTCmdtyData
            moSeasonalityData = oSeasonalityData

            ' A new empty dictionary is created on every call, so calling Initialize again drops
            ' any child packets already registered.
            mcolChildDPs = New Dictionary(Of String, CDP)

        Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Reads the record count under the reader lock; bar accessors need indexes inside the array
    ''' bounds, and this count is the one consistent with them at the moment of the read.
    ''' </summary>
    Public Overrides ReadOnly Property NumRec() As Integer
        Get
            Dim lResult As Integer
            Dim sNativeInfo As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    lResult = mlNumRec
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return lResult

        End Get
    End Property

    ''' <summary>
    ''' Each bar accessor takes and releases the reader lock per call, so reading Open and then
    ''' Close for the same record is two separate locked reads, and a writer can change the data
    ''' between them.
    ''' </summary>
    Public Overrides ReadOnly Property Open(ByVal nRec As Integer) As Single
        Get
            Dim fResult As Single
            Dim sNativeInfo As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    ' nRec must be within mafOpen's bounds; an out-of-range index throws, and if
                    ' the filter accepts it the result is 0.
                    fResult = mafOpen(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return fResult

        End Get
    End Property

    ''' <summary>
    ''' Same locked single-element read as Open, over mafHigh.
    ''' </summary>
    Public Overrides ReadOnly Property High(ByVal nRec As Integer) As Single
        Get
            Dim fResult As Single
            Dim sNativeInfo As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    fResult = mafHigh(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return fResult

        End Get
    End Property

    ''' <summary>
    ''' Same locked single-element read as Open, over mafLow.
    ''' </summary>
    Public Overrides ReadOnly Property Low(ByVal nRec As Integer) As Single
        Get
            Dim fResult As Single
            Dim sNativeInfo As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    fResult = mafLow(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return fResult

        End Get

    End Property

    ''' <summary>
    ''' Same locked single-element read as Open, over mafClose.
    ''' </summary>
    Public Overrides ReadOnly Property Close(ByVal nRec As Integer) As Single
        Get
            Dim fResult As Single
            Dim sNativeInfo As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    fResult = mafClose(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return fResult

        End Get
    End Property

    ''' <summary>
    ''' Same locked single-element read as Open, over mafVolume.
    ''' </summary>
    Public Overrides ReadOnly Property Volume(ByVal nRec As Integer) As Single
        Get
            Dim fResult As Single
            Dim sNativeInfo As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    fResult = mafVolume(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return fResult

        End Get
    End Property

    ''' <summary>
    ''' Same locked single-element read as Open, over mafOpenInt.
    ''' </summary>
    Public Overrides ReadOnly Property OpenInt(ByVal nRec As Integer) As Single
        Get
            Dim fResult As Single
            Dim sNativeInfo As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    fResult = mafOpenInt(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return fResult

        End Get
    End Property

    ''' <summary>
    ''' Same locked single-element read as Open, over madDate; on a caught failure the result is the
    ''' default Date value.
    ''' </summary>
    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            Dim dResult As Date
            Dim sNativeInfo As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    dResult = madDate(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return dResult

        End Get
    End Property

    ''' <summary>
    ''' The get and set both use moProfitData directly without the data lock; only the getter is
    ''' wrapped in the error filter.
    ''' </summary>
    Public Overrides Property ProfitData() As VT70.IProfitData
        Get
            Dim sNativeInfo As String = String.Empty
            Dim oResult As VT70.IProfitData

            Try

                oResult = moProfitData

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return oResult

        End Get
        Set(ByVal oProfitData As VT70.IProfitData)
            moProfitData = oProfitData
        End Set
    End Property

    ''' <summary>
    ''' Stores and returns the option data object without locking; SupportsOptions reads the same
    ''' field.
    ''' </summary>
    Public Overrides Property OptionData() As VT70.IOptionable
        Get
            Dim sNativeInfo As String = String.Empty
            Dim oResult As VT70.IOptionable

            Try

                oResult = moOptionData

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return oResult
        End Get
        Set(ByVal Value As VT70.IOptionable)
            moOptionData = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns False when no option data has been assigned, and otherwise passes on the option
    ''' object's own answer.
    ''' </summary>
    Public Overrides ReadOnly Property SupportsOptions() As Boolean
        Get
            Dim bResult As Boolean
            Dim sNativeInfo As String = String.Empty

            Try

                If moOptionData Is Nothing Then
                    bResult = False
                Else
                    bResult = moOptionData.SupportsOptions
                End If

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return bResult
        End Get
    End Property

    ''' <summary>
    ''' Returns the periodicity stored by Initialize; GetDP compares against this same field to
    ''' decide whether to return itself.
    ''' </summary>
    Public Overrides ReadOnly Property Periodicity() As VT70.enuPeriodicity
        Get
            Dim sNativeInfo As String = String.Empty
            Dim odResult As VT70.enuPeriodicity

            Try

                odResult = mnPeriodicity

            Catch ex As Exception When VT70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                VT70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

            End Try

            Return odResult

        End Get
    End Property

#End Region


End Class
