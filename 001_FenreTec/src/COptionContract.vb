' Holds one option contract's latest quote and Greeks, reads and writes them as attributes of an
' XML element, and derives per-record historical option prices, open interest, implied volatility
' and Greeks from a data provider passed in by the caller. The contract reference in moContract
' must be set, through the Contract setter or Load, before SetData or any historical property is
' used, because all of them read or write it. Historical values are computed on first request and
' cached in arrays sized to the provider's NumRec, with zero meaning "not yet computed". The Greek
' properties call CalcGreeks, which calls CalcStats first so that interest and IV are ready before
' the Greeks are derived. In every member, exceptions accepted by the native-exception filter are
' logged and swallowed, so the member returns its type's default value (0, Nothing or False).
Option Strict On
Option Explicit On

#Region " Imports "

Imports VTBase70
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip
Imports VTUtility70
Imports System.Xml
Imports System.Runtime.InteropServices
Imports VTVendorUtils70
#End Region

''' <summary>
''' Values are stored as Single, so Double results from the pricing helpers are narrowed with CSng
''' and lose precision beyond about seven significant digits.
''' </summary>
Public Class COptionContract
  Implements VTBase70.IOptionContract

#Region " Variables "

  ''' <summary>
  ''' Identity of the contract (symbol, call/put flag, strike, expiration, unit); SetData, Save and
  ''' every historical calculation dereference it.
  ''' </summary>
  Private moContract As VTBase70.IOption
  ''' <summary>
  ''' Current quote snapshot, filled either all at once by SetData or from XML by Load, and read
  ''' back unchanged by the getters.
  ''' </summary>
  Private mfBid As Single
  Private mfAsk As Single
  Private mfOpen As Single
  Private mfHigh As Single
  Private mfLow As Single
  Private mfLast As Single
  Private mfVolume As Single
  Private mfOpenInterest As Single
  Private mfPrevClose As Single
  Private mfPrevVolume As Single
  Private mfIV As Single
  Private mfDelta As Single
  Private mfTheta As Single
  Private mfVega As Single
  Private mfGamma As Single
  ''' <summary>
  ''' Timestamp of the snapshot, exposed through the Date property and written by Save in the US
  ''' format that Load expects.
  ''' </summary>
  Private mdLastUpdated As Date
  ''' <summary>
  ''' Per-record caches indexed by nRec, each resized to oDp.NumRec when its length differs; an
  ''' element value of 0 means the value has not been computed yet.
  ''' </summary>
  Private mafHistClose() As Single
  Private mafHistOpen() As Single
  Private mafHistHigh() As Single
  Private mafHistLow() As Single
  Private mafHistIV() As Single
  Private mafHistInterest() As Single
  Private mafHistDelta() As Single
  Private mafHistTheta() As Single
  Private mafHistGamma() As Single

#End Region

#Region "Properties"

#Region " IOptionContract Interface "

  '**
  '* Set all the input data in a single operation.
  '**
  Public Sub SetData(ByVal nUnit As Int32, ByVal fBid As Single, ByVal fAsk As Single, _
            ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fLast As Single, ByVal fPrevClose As Single, ByVal fVolume As Single, _
            ByVal fPrevVolume As Single, ByVal fOpenInterest As Single, ByVal fIV As Single, _
            ByVal fDelta As Single, ByVal fGamma As Single, ByVal fTheta As Single, _
            ByVal fVega As Single, ByVal dLastUpdated As Date) Implements IOptionContract.SetData
    ' sHdr starts empty, is handed to FilterNativeException and is then appended to the logged
    ' stack text under the native-exception heading.
    Const sPROC As String = "COptionContract.SetData"
    Dim sHdr As String = String.Empty

    Try

      ' Unit is stored on the contract object, not in a field here, so moContract must be assigned
      ' first; if it is Nothing this first statement throws and none of the quote fields are
      ' updated.
      moContract.Unit = nUnit
      mfBid = fBid
      mfAsk = fAsk
      mfOpen = fOpen
      mfHigh = fHigh
      mfLow = fLow
      mfLast = fLast
      mfPrevClose = fPrevClose
      mfVolume = fVolume
      mfPrevVolume = fPrevVolume
      mfOpenInterest = fOpenInterest
      mfIV = fIV
      mfDelta = fDelta
      mfGamma = fGamma
      mfTheta = fTheta
      mfVega = fVega
      mdLastUpdated = dLastUpdated

    Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
      modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                              "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
    End Try

  End Sub

  '**
  '* Option Contract object.
  '**
  Public Property Contract() As VTBase70.IOption Implements IOptionContract.Contract
    Get
      Const sPROC As String = "COptionContract.Contract.Get"
      Dim sHdr As String = String.Empty

      Try

        ' Every plain getter follows the same pattern: return the field, and on a filtered
        ' exception log it and fall through to the default value.
        Return moContract

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
    Set(ByVal oValue As VTBase70.IOption)
      ' Only the reference is replaced; the cached history arrays keep whatever was computed for
      ' the previous contract.
      moContract = oValue
    End Set
  End Property

  '**
  '* Non-zero for a contract listed by this participant
  '**
  Public ReadOnly Property Bid() As Single Implements IOptionContract.Bid
    Get
      ' Returns the value last set by SetData or Load, or 0 if neither has run.
      Const sPROC As String = "COptionContract.Bid.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfBid

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Non-zero for a contract listed by this participant
  '**
  Public ReadOnly Property Ask() As Single Implements IOptionContract.Ask
    Get
      Const sPROC As String = "COptionContract.Ask.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfAsk

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Option open price
  '**
  Public ReadOnly Property Open() As Single Implements IOptionContract.Open
    Get
      Const sPROC As String = "COptionContract.Open.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfOpen

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Option high price
  '**
  Public ReadOnly Property High() As Single Implements IOptionContract.High
    Get
      Const sPROC As String = "COptionContract.High.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfHigh

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Option low price
  '**
  Public ReadOnly Property Low() As Single Implements IOptionContract.Low
    Get
      Const sPROC As String = "COptionContract.Low.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfLow

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Option Close price
  '**
  Public ReadOnly Property Last() As Single Implements IOptionContract.Last
    Get
      Const sPROC As String = "COptionContract.Last.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfLast

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Option volume
  '**
  Public ReadOnly Property Volume() As Single Implements IOptionContract.Volume
    Get
      Const sPROC As String = "COptionContract.Volume.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfVolume

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Option previous day's volume
  '**
  Public ReadOnly Property PrevVolume() As Single Implements IOptionContract.PrevVolume
    Get
      Const sPROC As String = "COptionContract.PrevVolume.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfPrevVolume

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Option open interest
  '**
  Public ReadOnly Property OpenInterest() As Single Implements IOptionContract.OpenInterest
    Get
      Const sPROC As String = "COptionContract.OpenInterest.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfOpenInterest

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Previous day close price
  '**
  Public ReadOnly Property PrevClose() As Single Implements IOptionContract.PrevClose
    Get
      Const sPROC As String = "COptionContract.PrevClose.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfPrevClose

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Price change between close and previous close
  '**
  Public ReadOnly Property Change() As Single Implements IOptionContract.Change
    Get
      Const sPROC As String = "COptionContract.Change.Get"
      Dim sHdr As String = String.Empty

      Try

        ' Both prices must be non-zero, so a missing quote yields 0 rather than a misleading
        ' difference; for example Last 2.5 and PrevClose 2.0 give 0.5.
        If (mfLast <> 0) And (mfPrevClose <> 0) Then
          Change = mfLast - mfPrevClose
        Else
          Change = 0
        End If

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Percentage change between close and previous close
  '**
  Public ReadOnly Property ChangePct() As Single Implements IOptionContract.ChangePct
    Get
      Const sPROC As String = "COptionContract.ChangePct.Get"
      Dim sHdr As String = String.Empty

      Try

        If (mfLast <> 0) And (mfPrevClose <> 0) Then
          ' The zero check also avoids dividing by a zero PrevClose; with Last 2.5 and PrevClose
          ' 2.0 the result is (0.5 / 2.0) * 100 = 25.
          ChangePct = ((mfLast - mfPrevClose) / mfPrevClose * 100)
        Else
          ChangePct = 0
        End If

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Implied volatility
  '**
  Public ReadOnly Property IV() As Single Implements IOptionContract.IV
    Get
      Const sPROC As String = "COptionContract.IV.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfIV

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Delta
  '**
  Public ReadOnly Property Delta() As Single Implements IOptionContract.Delta
    Get
      Const sPROC As String = "COptionContract.Delta.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfDelta

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Gamma
  '**
  Public ReadOnly Property Gamma() As Single Implements IOptionContract.Gamma
    Get
      Const sPROC As String = "COptionContract.Gamma.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfGamma

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Theta
  '**
  Public ReadOnly Property Theta() As Single Implements IOptionContract.Theta
    Get
      Const sPROC As String = "COptionContract.Theta.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfTheta

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Vega
  '**
  Public ReadOnly Property Vega() As Single Implements IOptionContract.Vega
    Get
      Const sPROC As String = "COptionContract.Vega.Get"
      Dim sHdr As String = String.Empty

      Try

        Return mfVega

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Time
  '**
  Public ReadOnly Property [Date]() As Date Implements IOptionContract.Date
    Get
      Const sPROC As String = "COptionContract.Date.Get"
      Dim sHdr As String = String.Empty

      Try

        ' Returns the snapshot time from SetData or Load, or Date's default value if neither has
        ' run.
        Return mdLastUpdated

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Historical high (for put and call)
  '**
  Public ReadOnly Property HistHigh(ByVal oDp As VTBase70.CNSDPBase, ByVal nRec As Int32) As Single Implements IOptionContract.HistHigh
    Get
      Const sPROC As String = "COptionContract.HistHigh.Get"
      Dim sHdr As String = String.Empty

      Try

        ' A missing array, or one whose length no longer matches NumRec, is reallocated without
        ' Preserve, so every previously cached high is discarded and recomputed on demand.
        If (mafHistHigh Is Nothing) OrElse (mafHistHigh.Length <> oDp.NumRec) Then _
                    ReDim mafHistHigh(oDp.NumRec - 1)

        ' Records dated on or after expiration are never priced; for them the cached value is
        ' returned, which is 0 after a fresh allocation.
        If (oDp.Date(nRec) < moContract.ExpirationDate) Then
          ' Zero is the "not computed" marker, so a record whose computed price is exactly 0 is
          ' priced again on every call.
          If (mafHistHigh(nRec) = 0) Then
            ' A call is priced from the underlying's high and a put from the underlying's low,
            ' pairing the option's high with the underlying extreme that favours that option type.
            If (moContract.Call) Then
              mafHistHigh(nRec) = CSng(oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.High(nRec)))
            Else
              mafHistHigh(nRec) = CSng(oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Low(nRec)))
            End If
          End If
        End If

        ' An nRec outside 0 to NumRec-1 throws here or at the earlier array access, and the result
        ' then depends on the exception filter.
        Return mafHistHigh(nRec)

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Historical close (for put and call)
  '**
  Public ReadOnly Property HistClose(ByVal oDp As VTBase70.CNSDPBase, ByVal nRec As Int32) As Single Implements IOptionContract.HistClose
    Get
      Const sPROC As String = "COptionContract.HistClose.Get"
      Dim sHdr As String = String.Empty

      Try

        ' Same resize-and-cache scheme as HistHigh, but both calls and puts are priced from the
        ' underlying close, so no call/put branch is needed.
        If (mafHistClose Is Nothing) OrElse (mafHistClose.Length <> oDp.NumRec) Then _
                    ReDim mafHistClose(oDp.NumRec - 1)

        ' Only dates before expiration are priced, and only when the cached value is still 0.
        If (oDp.Date(nRec) < moContract.ExpirationDate) Then
          If (mafHistClose(nRec) = 0) Then _
             mafHistClose(nRec) = CSng(oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Close(nRec)))
        End If

        Return mafHistClose(nRec)

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Historical low (for put and call)
  '**
  Public ReadOnly Property HistLow(ByVal oDp As VTBase70.CNSDPBase, ByVal nRec As Int32) As Single Implements IOptionContract.HistLow
    Get
      Const sPROC As String = "COptionContract.HistLow.Get"
      Dim sHdr As String = String.Empty

      Try

        ' Resizing to NumRec discards all cached lows whenever the record count changes.
        If (mafHistLow Is Nothing) OrElse (mafHistLow.Length <> oDp.NumRec) Then _
                    ReDim mafHistLow(oDp.NumRec - 1)

        If (oDp.Date(nRec) < moContract.ExpirationDate) Then
          If mafHistLow(nRec) = 0 Then
            ' Mirror of HistHigh: a call's low is priced from the underlying low, and a put's low
            ' from the underlying high.
            If (moContract.Call) Then
              mafHistLow(nRec) = CSng(oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Low(nRec)))
            Else
              mafHistLow(nRec) = CSng(oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.High(nRec)))
            End If
          End If
        End If

        Return mafHistLow(nRec)

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Historical open (for put and call)
  '**
  Public ReadOnly Property HistOpen(ByVal oDp As VTBase70.CNSDPBase, ByVal nRec As Int32) As Single Implements IOptionContract.HistOpen
    Get
      Const sPROC As String = "COptionContract.HistOpen.Get"
      Dim sHdr As String = String.Empty

      Try

        ' Like HistClose, both calls and puts use the same underlying field (the open), so there
        ' is no call/put branch.
        If (mafHistOpen Is Nothing) OrElse (mafHistOpen.Length <> oDp.NumRec) Then _
                    ReDim mafHistOpen(oDp.NumRec - 1)

        If (oDp.Date(nRec) < moContract.ExpirationDate) Then
          If (mafHistOpen(nRec) = 0) Then _
             mafHistOpen(nRec) = CSng(oDp.OptionData.OptionPrice(oDp.Date(nRec), moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDp.Open(nRec)))
        End If

        Return mafHistOpen(nRec)

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Historical open interest
  '**
  Public ReadOnly Property HistInterest(ByVal oDp As VTBase70.CNSDPBase, ByVal nRec As Int32) As Single Implements IOptionContract.HistInterest
    Get
      Const sPROC As String = "COptionContract.HistInterest.Get"
      Dim sHdr As String = String.Empty

      Try

        ' CalcStats allocates and fills both the interest and the IV caches for this record, so
        ' the array is guaranteed to exist before it is indexed.
        CalcStats(oDp, nRec)

        ' For records on or after expiration CalcStats skips the calculation, so this returns 0.
        Return mafHistInterest(nRec)

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Historical implied volatility
  '**
  Public ReadOnly Property HistIV(ByVal oDp As VTBase70.CNSDPBase, ByVal nRec As Int32) As Single Implements IOptionContract.HistIV
    Get
      Const sPROC As String = "COptionContract.HistIV.Get"
      Dim sHdr As String = String.Empty

      Try

        ' IV is produced by the same CalcStats call as open interest, so requesting either one
        ' fills both caches for nRec.
        CalcStats(oDp, nRec)

        Return mafHistIV(nRec)

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Historical delta
  '**
  Public ReadOnly Property HistDelta(ByVal oDp As VTBase70.CNSDPBase, ByVal nRec As Int32) As Single Implements IOptionContract.HistDelta
    Get
      Const sPROC As String = "COptionContract.HistDelta.Get"
      Dim sHdr As String = String.Empty

      Try

        ' CalcGreeks fills delta, gamma and theta together, and HistGamma and HistTheta rely on
        ' the same call.
        CalcGreeks(oDp, nRec)

        ' Returns 0 for records on or after expiration, because CalcGreeks leaves them uncomputed.
        Return mafHistDelta(nRec)

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Historical gamma
  '**
  Public ReadOnly Property HistGamma(ByVal oDp As VTBase70.CNSDPBase, ByVal nRec As Int32) As Single Implements IOptionContract.HistGamma
    Get
      Const sPROC As String = "COptionContract.HistGamma.Get"
      Dim sHdr As String = String.Empty

      Try

        CalcGreeks(oDp, nRec)

        Return mafHistGamma(nRec)

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Historical theta
  '**
  Public ReadOnly Property HistTheta(ByVal oDp As VTBase70.CNSDPBase, ByVal nRec As Int32) As Single Implements IOptionContract.HistTheta
    Get
      Const sPROC As String = "COptionContract.HistTheta.Get"
      Dim sHdr As String = String.Empty

      Try

        CalcGreeks(oDp, nRec)

        Return mafHistTheta(nRec)

      Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
        modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
      End Try

    End Get
  End Property

  '**
  '* Load data from Xml node
  '**
  Public Function Load(ByVal xmlNode As XmlNode, ByVal sUnderlyingSymbol As String) As Boolean Implements IOptionContract.Load
    Const sPROC As String = "COptionContract.Load"
    Dim sHdr As String = String.Empty

    Try

      ' Load always builds a fresh COption, replacing any contract set earlier through the
      ' Contract property.
      moContract = New VTBase70.COption()

      moContract.Symbol = modXmlUtils.GetXMLValue(xmlNode, "@Symbol")

      ' The symbol is decoded into the call flag, expiration and strike; VB passes these
      ' properties ByRef through temporaries and writes them back after the call. On a failed
      ' parse, Load returns False before any other attribute is read.
      If Not ParseOptionSymbol(moContract.Symbol, moContract.Call, Nothing, moContract.ExpirationDate, moContract.StrikePrice) Then
        Return False
      End If

      moContract.UnderlyingSymbol = sUnderlyingSymbol
      ' Unit and every price attribute must be present and numeric; a missing or malformed value
      ' throws inside Parse, and if the filter catches it Load returns False with only some fields
      ' updated.
      moContract.Unit = Int32.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Unit"))

      ' Parsed with the US date helper that matches DateFormatToUS in Save, so saved timestamps
      ' read back identically.
      mdLastUpdated = modDBUtils.DateStringToUS(modXmlUtils.GetXMLValue(xmlNode, "@LastUpdated"))

      ' Single.Parse uses the current culture, the same culture Save uses with ToString, so the
      ' round trip depends on loading and saving under the same regional settings.
      mfAsk = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Ask"))
      mfBid = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Bid"))
      mfOpen = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Open"))
      mfHigh = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@High"))
      mfLow = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Low"))
      mfLast = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Last"))
      mfPrevClose = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@PrevClose"))
      mfVolume = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Volume"))
      mfPrevVolume = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@PrevVolume"))
      mfOpenInterest = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@OpenInterest"))
      mfIV = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@IV"))
      mfDelta = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Delta"))
      mfGamma = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Gamma"))
      mfTheta = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Theta"))
      mfVega = Single.Parse(modXmlUtils.GetXMLValue(xmlNode, "@Vega"))

      ' True only when the symbol parsed and every attribute converted without an exception.
      Return True

    Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
      modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                              "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
    End Try
  End Function

  '**
  '* Save the object data.
  '**
  Public Sub Save(ByVal xmlWriter As XmlTextWriter) Implements IOptionContract.Save
    Const sPROC As String = "COptionContract.Save"
    Dim sHdr As String = String.Empty

    Try

      ' Writes one Contract element whose attribute names match those Load reads; the underlying
      ' symbol is not written, because Load receives it as a parameter.
      With xmlWriter

        modXmlUtils.XMLNewLine(xmlWriter, 2)
        .WriteStartElement("Contract")

        ' Symbol and Unit come from moContract, so Save throws on a Nothing contract and the error
        ' is handled by the filter below.
        .WriteAttributeString("Symbol", moContract.Symbol)
        .WriteAttributeString("LastUpdated", modDBUtils.DateFormatToUS(mdLastUpdated))
        .WriteAttributeString("Unit", moContract.Unit.ToString)

        ' Each Single is written with the current culture's ToString, which Load's Single.Parse
        ' reverses under the same culture.
        .WriteAttributeString("Ask", mfAsk.ToString)
        .WriteAttributeString("Bid", mfBid.ToString)
        .WriteAttributeString("Open", mfOpen.ToString)
        .WriteAttributeString("High", mfHigh.ToString)
        .WriteAttributeString("Low", mfLow.ToString)
        .WriteAttributeString("Last", mfLast.ToString)
        .WriteAttributeString("PrevClose", mfPrevClose.ToString)
        .WriteAttributeString("Volume", mfVolume.ToString)
        .WriteAttributeString("PrevVolume", mfPrevVolume.ToString)

        .WriteAttributeString("OpenInterest", mfOpenInterest.ToString)
        .WriteAttributeString("IV", mfIV.ToString)
        .WriteAttributeString("Delta", mfDelta.ToString)
        .WriteAttributeString("Gamma", mfGamma.ToString)
        .WriteAttributeString("Theta", mfTheta.ToString)
        .WriteAttributeString("Vega", mfVega.ToString)

        modXmlUtils.XMLNewLine(xmlWriter, 2)
        ' Closes the Contract element opened above; an exception before this point leaves the
        ' element open in the writer.
        .WriteEndElement()

      End With

    Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sHdr)
      modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & _
                              "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sHdr, False)
    End Try
  End Sub

#End Region

#End Region

#Region " Private Methods "

  ''' <summary>
  ''' Makes sure delta, gamma and theta for nRec are available in their caches, allocating each
  ''' array to NumRec first and discarding old values if the length changed.
  ''' </summary>
  Private Sub CalcGreeks(ByVal oDp As VTBase70.CNSDPBase, ByVal nRec As Int32)
    If (mafHistDelta Is Nothing OrElse mafHistDelta.Length <> oDp.NumRec) Then _
              ReDim mafHistDelta(oDp.NumRec - 1)

    If (mafHistGamma Is Nothing OrElse mafHistGamma.Length <> oDp.NumRec) Then _
              ReDim mafHistGamma(oDp.NumRec - 1)

    If (mafHistTheta Is Nothing OrElse mafHistTheta.Length <> oDp.NumRec) Then _
              ReDim mafHistTheta(oDp.NumRec - 1)

    With moContract
      ' Greeks are computed only for dates before expiration; later records keep 0 in all three
      ' arrays.
      If (oDp.Date(nRec) < .ExpirationDate) Then
        ' Runs first because the Greek calculation below takes this record's cached interest and
        ' IV as inputs.
        CalcStats(oDp, nRec)

        ' If any one of the three is still 0, all three are recalculated together, since the
        ' helper always writes all three outputs.
        If (mafHistDelta(nRec) = 0) OrElse _
           (mafHistGamma(nRec) = 0) OrElse _
           (mafHistTheta(nRec) = 0) Then

          ' Uses the underlying close as the price input and writes delta, gamma and theta
          ' straight into the array elements passed as output arguments.
          OptionCalculateDeltaGammaTheta(.Call, oDp.Close(nRec), .StrikePrice, mafHistInterest(nRec), mafHistIV(nRec), _
              oDp.Date(nRec), .ExpirationDate, mafHistDelta(nRec), mafHistGamma(nRec), mafHistTheta(nRec))

        End If
      End If
    End With

  End Sub

  ''' <summary>
  ''' Fills the open-interest and IV caches for one record from the provider's option data, which
  ''' HistInterest, HistIV and CalcGreeks all depend on.
  ''' </summary>
  Private Sub CalcStats(ByVal oDP As VTBase70.CNSDPBase, ByVal nRec As Int32)

    If (mafHistInterest Is Nothing OrElse mafHistInterest.Length <> oDP.NumRec) Then _
              ReDim mafHistInterest(oDP.NumRec - 1)

    If (mafHistIV Is Nothing OrElse mafHistIV.Length <> oDP.NumRec) Then _
              ReDim mafHistIV(oDP.NumRec - 1)

    ' As with prices, records dated on or after expiration are left at 0.
    If (oDP.Date(nRec) < moContract.ExpirationDate) Then
      ' Recalculates when either value is still 0, so a record whose real IV or interest is 0 is
      ' requested again on each call.
      If (mafHistInterest(nRec) = 0) OrElse _
         (mafHistIV(nRec) = 0) Then

        ' The stats are looked up by record date, call flag, strike, expiration and underlying
        ' close, and both array elements are passed in to receive the results.
        oDP.OptionData.GetOptionStats(oDP.Date(nRec), _
                moContract.Call, moContract.StrikePrice, moContract.ExpirationDate, oDP.Close(nRec), mafHistInterest(nRec), mafHistIV(nRec))

      End If
    End If

  End Sub

#End Region

End Class
