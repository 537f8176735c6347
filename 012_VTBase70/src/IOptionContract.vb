' Declares the COM-visible contract for one option contract's market data. It combines an IOption
' identity, read-only quote and sensitivity values, historical values looked up by data object and
' record, and XML load and save. None of the quote properties has a setter, so SetData is the only
' member here that fills them.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices

<GuidAttribute("20FAA011-8298-4F38-806C-5021CC70F7D8")> _
Public Interface IOptionContract

    ' The option contract
    Property Contract() As IOption

    ReadOnly Property Bid() As Single
    ReadOnly Property Ask() As Single
    ReadOnly Property Open() As Single
    ReadOnly Property High() As Single
    ReadOnly Property Low() As Single
    ReadOnly Property Last() As Single
    ReadOnly Property PrevClose() As Single
    ReadOnly Property Change() As Single
    ReadOnly Property ChangePct() As Single
    ReadOnly Property Volume() As Single
    ReadOnly Property PrevVolume() As Single
    ReadOnly Property OpenInterest() As Single
    ReadOnly Property IV() As Single
    ReadOnly Property Delta() As Single
    ReadOnly Property Theta() As Single
    ReadOnly Property Vega() As Single
    ReadOnly Property Gamma() As Single

    ''' <summary>
    ''' Bracketed because Date is a Visual Basic keyword; callers can still write contract.Date.
    ''' </summary>
    ReadOnly Property [Date]() As Date

    ''' <summary>
    ''' HistClose is the default property, so contract(oDp, nRec) reads the historical close
    ''' directly, while the other Hist members must be called by name. Every Hist member takes the
    ''' same data object and record pair.
    ''' </summary>
    Default ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ' Set the unit and the quote in a single operation; the contract must be set first.
    Sub SetData(ByVal nUnit As Integer, ByVal fBid As Single, ByVal fAsk As Single, _
                ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fLast As Single, ByVal fPrevClose As Single, ByVal fVolume As Single, _
                ByVal fPrevVolume As Single, ByVal fOpenInterest As Single, ByVal fIV As Single, _
                ByVal fDelta As Single, ByVal fGamma As Single, ByVal fTheta As Single, _
                ByVal fVega As Single, ByVal dLastUpdated As Date)

    ' Read and write the contract as a Contract element of the chain file.
    Function Load(ByVal xmlNode As System.Xml.XmlNode, ByVal sUnderlyingSymbol As String) As Boolean
    ''' <summary>
    ''' Takes an XmlTextWriter, so saving writes the element out as a stream, while Load reads from
    ''' an already parsed node. Load also needs the underlying symbol, which Save does not take.
    ''' </summary>
    Sub Save(ByVal xmlWriter As System.Xml.XmlTextWriter)
End Interface
