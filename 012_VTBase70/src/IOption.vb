Option Strict On
Option Explicit On

Imports System
Imports System.IO

''' <summary>
''' IComparable supplies the default ordering, which sorts of option arrays or lists use when no
''' comparer is given.
''' </summary>
Partial Public Interface IOption
    Inherits IComparable

    ' Deep copy of the option.
    Function Clone() As IOption

    ' Shallow copy of properties.
    Sub CopyProperties(ByVal oSource As IOption)

    ''' <summary>
    ''' ToBinary and FromBinary must handle the same fields, in the same order and with the same
    ''' types, or a stored option will not read back.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

    Property Symbol() As String
    Property OldSymbol() As String
    Property UnderlyingSymbol() As String
    ''' <summary>
    ''' Call is a VB keyword, hence the brackets.
    ''' </summary>
    Property [Call]() As Boolean
    ''' <summary>
    ''' Single keeps about seven significant digits, so a strike such as 1234.5678 is not stored
    ''' exactly.
    ''' </summary>
    Property StrikePrice() As Single
    Property ExpirationDate() As Date

    ' Unit holds the decimal places for the option prices.
    Property Unit() As Integer

    ' True if this option came from the real options chain,
    ' false if it was built by a symbol name.
    Property IsFromRealChain() As Boolean
End Interface
