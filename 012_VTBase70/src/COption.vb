Option Strict On
Option Explicit On

Imports System.IO

''' <summary>
''' One option contract: call or put, strike and expiration. Options sort by expiration, then
''' strike, then puts before calls.
''' </summary>
Public Class COption
    Implements IOption

    ''' <summary>
    ''' Holds one option contract's eight fields. CopyProperties copies them from any IOption, and
    ''' Clone builds on it. ToBinary and FromBinary write and read the fields in one fixed order,
    ''' and CompareTo orders contracts by expiration, strike and type. The strings start as
    ''' String.Empty, so a new option can be written at once, because BinaryWriter.Write throws on a
    ''' Nothing string.
    ''' </summary>
    Private msSymbol As String = String.Empty
    Private msOldSymbol As String = String.Empty
    Private msUnderlyingSymbol As String = String.Empty
    Private mbCall As Boolean
    Private mfStrikePrice As Single
    Private mdExpirationDate As Date
    Private mnUnit As Integer
    Private mbIsFromRealChain As Boolean

    Public Function Clone() As IOption Implements IOption.Clone
        Dim oClone As New COption
        ' The copy is always a new COption, whatever IOption implementation it is compared or
        ' stored with later.
        oClone.CopyProperties(Me)
        Return oClone
    End Function

    ''' <summary>
    ''' Reads through IOption so any implementation can be the source; a field left out here would
    ''' also be lost by Clone.
    ''' </summary>
    Public Sub CopyProperties(ByVal oSource As IOption) Implements IOption.CopyProperties
        msSymbol = oSource.Symbol
        msOldSymbol = oSource.OldSymbol
        msUnderlyingSymbol = oSource.UnderlyingSymbol
        mbCall = oSource.Call
        mfStrikePrice = oSource.StrikePrice
        mdExpirationDate = oSource.ExpirationDate
        mnUnit = oSource.Unit
        mbIsFromRealChain = oSource.IsFromRealChain
    End Sub

    ''' <summary>
    ''' The field order here must match FromBinary exactly, since the stream carries no names or
    ''' tags.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IOption.ToBinary
        oWriter.Write(msSymbol)
        oWriter.Write(msOldSymbol)
        oWriter.Write(msUnderlyingSymbol)
        oWriter.Write(mbCall)
        oWriter.Write(mfStrikePrice)
        ' ToBinary packs the Date, including its Kind, into one Int64, which FromBinary reads back
        ' with Date.FromBinary.
        oWriter.Write(mdExpirationDate.ToBinary)
        oWriter.Write(mnUnit)
        oWriter.Write(mbIsFromRealChain)
    End Sub

    ''' <summary>
    ''' Reads in ToBinary's order. A stream written in another order gives wrong values or an
    ''' EndOfStreamException.
    ''' </summary>
    Public Sub FromBinary(ByVal oReader As BinaryReader) Implements IOption.FromBinary
        msSymbol = oReader.ReadString
        msOldSymbol = oReader.ReadString
        msUnderlyingSymbol = oReader.ReadString
        mbCall = oReader.ReadBoolean
        mfStrikePrice = oReader.ReadSingle
        mdExpirationDate = Date.FromBinary(oReader.ReadInt64)
        mnUnit = oReader.ReadInt32
        mbIsFromRealChain = oReader.ReadBoolean
    End Sub

    Public Function CompareTo(ByVal oOther As Object) As Integer Implements IComparable.CompareTo
        ' A non-IOption argument throws InvalidCastException here.
        Dim oOption As IOption = CType(oOther, IOption)
        Dim nResult As Integer = mdExpirationDate.CompareTo(oOption.ExpirationDate)

        If nResult = 0 Then nResult = mfStrikePrice.CompareTo(oOption.StrikePrice)
        ' Boolean.CompareTo puts False before True, so puts sort first. With the same expiration
        ' and a strike of 50 in both, the put gives False.CompareTo(True) < 0. A strike of 45
        ' still sorts before 50 whatever the type.
        If nResult = 0 Then nResult = mbCall.CompareTo(oOption.Call)
        Return nResult
    End Function

    Public Property Symbol() As String Implements IOption.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    Public Property OldSymbol() As String Implements IOption.OldSymbol
        Get
            Return msOldSymbol
        End Get
        Set(ByVal Value As String)
            msOldSymbol = Value
        End Set
    End Property

    Public Property UnderlyingSymbol() As String Implements IOption.UnderlyingSymbol
        Get
            Return msUnderlyingSymbol
        End Get
        Set(ByVal Value As String)
            msUnderlyingSymbol = Value
        End Set
    End Property

    Public Property [Call]() As Boolean Implements IOption.Call
        Get
            Return mbCall
        End Get
        Set(ByVal Value As Boolean)
            mbCall = Value
        End Set
    End Property

    Public Property StrikePrice() As Single Implements IOption.StrikePrice
        Get
            Return mfStrikePrice
        End Get
        Set(ByVal Value As Single)
            mfStrikePrice = Value
        End Set
    End Property

    Public Property ExpirationDate() As Date Implements IOption.ExpirationDate
        Get
            Return mdExpirationDate
        End Get
        Set(ByVal Value As Date)
            mdExpirationDate = Value
        End Set
    End Property

    Public Property Unit() As Integer Implements IOption.Unit
        Get
            Return mnUnit
        End Get
        Set(ByVal Value As Integer)
            mnUnit = Value
        End Set
    End Property

    Public Property IsFromRealChain() As Boolean Implements IOption.IsFromRealChain
        Get
            Return mbIsFromRealChain
        End Get
        Set(ByVal Value As Boolean)
            mbIsFromRealChain = Value
        End Set
    End Property

End Class
