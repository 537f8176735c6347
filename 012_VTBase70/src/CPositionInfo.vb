' Holds the state of one position leg (instrument identity, entry data, latest quotes, margin and
' option attributes) behind properties, and answers per-record option history queries by looking
' up the option contract for the stored symbol. The data provider and the historical flag are
' fixed at construction. The flag picks between the historical and the live contract lookup, so
' Symbol must be set before OptionLast, IV or Interest is called. Clone builds a new instance on
' the same provider and flag and copies the fields through the property setters. Getters, Clone
' and the history functions share one error pattern: a filtered catch logs native exception
' details, and the member then returns its type's default value.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Partial Public Class CPositionInfo
    ''' <summary>
    ''' Provider from the constructor, used for the contract lookups and handed on to the contract's
    ''' history calls. Clone passes the same reference to the copy, so clones share it.
    ''' </summary>
    Private moDP As CNSDPBase
    ''' <summary>
    ''' Set in the constructor. True routes every lookup below to GetHistOptionContract, and False
    ''' routes it to GetOptionContract.
    ''' </summary>
    Private mbHistorical As Boolean

    ''' <summary>
    ''' Key for both contract lookups, so the history functions depend on it being set before they
    ''' are called.
    ''' </summary>
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    Private mnLegID As Integer          '0-based
    Private mfEntryPrice As Single
    Private mfStockPriceAtEntry As Single
    Private mfQuantity As Single
    Private mfBid As Single
    Private mfAsk As Single
    Private mfLast As Single
    Private mfVolume As Single
    ''' <summary>
    ''' Stored implied volatility returned by IVActual. This is separate from IV(nDailyRec), which
    ''' reads the contract's history instead.
    ''' </summary>
    Private mfIV As Single
    ''' <summary>
    ''' The only Double among the numeric fields; the others are Single, so arithmetic that mixes
    ''' them widens to Double.
    ''' </summary>
    Private mdMargin As Double

    ''' <summary>
    ''' Contract object set from outside. OptionLast, IV and Interest do not use it; they resolve a
    ''' contract through moDP.OptionData by symbol instead.
    ''' </summary>
    Private moContract As IOption
    Private mnOrderClass As IOrder.enuOrderClass
    Private mbOptionITM As Boolean
    Private mnOptionExpiration As Integer
    Private mfOptionOffsetAmount As Single
    Private mfPairPrice1 As Single
    Private mfPairPrice2 As Single
    Private mfPairWt1 As Single
    Private mfPairWt2 As Single

    ''' <summary>
    ''' All other fields start at their defaults (Nothing, 0, False) until assigned through the
    ''' properties.
    ''' </summary>
    Public Sub New(ByVal oDP As CNSDPBase, ByVal bHistorical As Boolean)
        moDP = oDP
        mbHistorical = bHistorical
    End Sub

    ''' <summary>
    ''' Copies field by field through the property setters, which have no side effects, so the order
    ''' of assignment does not matter. The copy gets the same provider, the same flag and the same
    ''' Contract reference, so changes made to that contract object are visible through both
    ''' instances. If a filtered exception is caught, Clone returns Nothing after logging.
    ''' </summary>
    Public Function Clone() As CPositionInfo
        Dim sNativeInfo As String = String.Empty
        Try
            ' The brackets make the name an identifier, since Or is a VB keyword.
            Dim [oR] As New CPositionInfo(moDP, mbHistorical)

            [oR].Symbol = msSymbol
            [oR].Country = msCountry
            [oR].Exchange = msExchange
            [oR].SymbolType = mnSymbolType
            [oR].LegID = mnLegID
            [oR].EntryPrice = mfEntryPrice
            [oR].StockPriceAtEntry = mfStockPriceAtEntry
            [oR].Quantity = mfQuantity
            [oR].Ask = mfAsk
            [oR].Bid = mfBid
            [oR].Last = mfLast
            [oR].Volume = mfVolume
            [oR].IVActual = mfIV
            [oR].Margin = mdMargin

            [oR].Contract = moContract
            [oR].OrderClass = mnOrderClass
            [oR].OptionITM = mbOptionITM
            [oR].OptionExpiration = mnOptionExpiration
            [oR].OptionOffsetAmount = mfOptionOffsetAmount

            ' Assigning to the function name sets the return value. On a caught exception this
            ' line is skipped, and the result stays Nothing.
            Clone = [oR]
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Whatever the filter left in sNativeInfo is appended after the managed stack trace,
            ' so one log entry carries both views of the failure.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Every getter follows this shape: it reads the backing field inside the filtered Try, so a
    ''' caught failure yields the type's default. Setters assign directly, with no validation and no
    ''' error handling.
    ''' </summary>
    Public Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = msSymbol
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As String)
            msSymbol = value
        End Set
    End Property

    Public Property Country() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Country = msCountry
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As String)
            msCountry = value
        End Set
    End Property

    Public Property Exchange() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Exchange = msExchange
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As String)
            msExchange = value
        End Set
    End Property

    Public Property SymbolType() As enuSymbolType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SymbolType = mnSymbolType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As enuSymbolType)
            mnSymbolType = value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts any Integer, including negative values; the 0-based convention noted on
    ''' the field is not checked here.
    ''' </summary>
    Public Property LegID() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LegID = mnLegID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Integer)
            mnLegID = value
        End Set
    End Property

    Public Property EntryPrice() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                EntryPrice = mfEntryPrice
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfEntryPrice = value
        End Set
    End Property

    Public Property StockPriceAtEntry() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                StockPriceAtEntry = mfStockPriceAtEntry
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfStockPriceAtEntry = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as Single, so fractional quantities are kept as given.
    ''' </summary>
    Public Property Quantity() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Quantity = mfQuantity
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfQuantity = value
        End Set
    End Property

    Public Property Bid() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Bid = mfBid
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfBid = value
        End Set
    End Property

    Public Property Ask() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Ask = mfAsk
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfAsk = value
        End Set
    End Property

    Public Property Last() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Last = mfLast
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfLast = value
        End Set
    End Property

    Public Property Volume() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Volume = mfVolume
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfVolume = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored mfIV and makes no contract lookup, unlike IV(nDailyRec).
    ''' </summary>
    Public Property IVActual() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IVActual = mfIV
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfIV = value
        End Set
    End Property

    Public Property Margin() As Double
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Margin = mdMargin
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Double)
            mdMargin = value
        End Set
    End Property

    ''' <summary>
    ''' Resolves the contract for msSymbol on every call, with no caching, and chooses the
    ''' historical or live lookup by mbHistorical. It then asks that contract for the close at the
    ''' given record, using the stored provider. If the lookup yields Nothing, the HistClose call
    ''' throws; if the filter accepts that exception, the result is 0 after logging.
    ''' </summary>
    Public Function OptionLast(nDailyRec As Integer) As Single
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oContract As IOptionContract

            If mbHistorical Then
                oContract = moDP.OptionData.GetHistOptionContract(msSymbol)
            Else
                oContract = moDP.OptionData.GetOptionContract(msSymbol)
            End If

            ' nDailyRec is passed through unchecked, so any range rule belongs to HistClose.
            OptionLast = oContract.HistClose(moDP, nDailyRec)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Same as the overload above, except that the supplied oDP replaces moDP for both the lookup
    ''' and HistClose, while mbHistorical still comes from this instance. For example, a historical
    ''' position queried with another provider still calls GetHistOptionContract, but on that
    ''' provider.
    ''' </summary>
    Public Function OptionLast(oDP As CNSDPBase, nRec As Integer) As Single
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oContract As IOptionContract

            If mbHistorical Then
                oContract = oDP.OptionData.GetHistOptionContract(msSymbol)
            Else
                oContract = oDP.OptionData.GetOptionContract(msSymbol)
            End If

            OptionLast = oContract.HistClose(oDP, nRec)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as OptionLast, returning the contract's implied volatility for the record
    ''' through HistIV with the stored provider.
    ''' </summary>
    Public Function IV(nDailyRec As Integer) As Single
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oContract As IOptionContract

            If mbHistorical Then
                oContract = moDP.OptionData.GetHistOptionContract(msSymbol)
            Else
                oContract = moDP.OptionData.GetOptionContract(msSymbol)
            End If

            IV = oContract.HistIV(moDP, nDailyRec)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup again, returning HistInterest for the record. The result is Single, and it is 0
    ''' on a caught failure.
    ''' </summary>
    Public Function Interest(nDailyRec As Integer) As Single
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oContract As IOptionContract

            If mbHistorical Then
                oContract = moDP.OptionData.GetHistOptionContract(msSymbol)
            Else
                oContract = moDP.OptionData.GetOptionContract(msSymbol)
            End If

            Interest = oContract.HistInterest(moDP, nDailyRec)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Property OrderClass() As IOrder.enuOrderClass
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OrderClass = mnOrderClass
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As IOrder.enuOrderClass)
            mnOrderClass = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as a plain Integer; nothing here converts or checks it.
    ''' </summary>
    Public Property OptionExpiration() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OptionExpiration = mnOptionExpiration
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Integer)
            mnOptionExpiration = value
        End Set
    End Property

    Public Property OptionITM() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OptionITM = mbOptionITM
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Boolean)
            mbOptionITM = value
        End Set
    End Property

    Public Property OptionOffsetAmount() As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OptionOffsetAmount = mfOptionOffsetAmount
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As Single)
            mfOptionOffsetAmount = value
        End Set
    End Property

    ''' <summary>
    ''' Plain reference holder: the getter returns the same object that was set, so callers share it
    ''' with this position and with any clone made from it.
    ''' </summary>
    Public Property Contract() As IOption
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Contract = moContract
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(value As IOption)
            moContract = value
        End Set
    End Property
End Class
