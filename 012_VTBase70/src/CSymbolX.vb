' Carries one symbol's descriptive and pricing values as public fields and serializes them to and
' from a binary stream in a fixed order. ToBinary and FromBinary must list the fields in the same
' order and with the same widths, since the stream has no markers a reader could realign on.
' Initialize sets every field at once, and Clone builds its copy through Initialize. Exceptions
' accepted by the native filter are logged and not rethrown.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Public Class CSymbolX
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public sUnderlyer As String
    Public dblPriceFactor As Double
    Public dblMargin As Double
    Public fExchangeRate As Single
    Public nCurrencyIndicator As enuGlobalCurrencyIndicator

    ''' <summary>
    ''' Strings are written length-prefixed, and enums are written as 32-bit Integers. The fixed
    ''' part is 28 bytes (two enums at 4, two Doubles at 8, one Single at 4), plus each string's
    ''' prefix and UTF-8 bytes; for example, "XYZ" takes 4 bytes. BinaryWriter.Write rejects a
    ''' Nothing string, so all four strings must be set first.
    ''' </summary>
    Public Sub ToBinary(oBin As System.IO.BinaryWriter)
        Dim sNativeInfo As String = String.Empty
        Try
            oBin.Write(sSymbol)
            oBin.Write(sCountry)
            oBin.Write(sExchange)
            oBin.Write(CInt(nSymbolType))
            oBin.Write(sUnderlyer)
            oBin.Write(dblPriceFactor)
            oBin.Write(dblMargin)
            oBin.Write(fExchangeRate)
            oBin.Write(CInt(nCurrencyIndicator))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Must mirror ToBinary exactly. If a read fails and the filter catches it, the fields read
    ''' before the failure are already updated and the later ones keep their old values.
    ''' </summary>
    Public Sub FromBinary(oBin As System.IO.BinaryReader)
        Dim sNativeInfo As String = String.Empty
        Try
            sSymbol = oBin.ReadString
            sCountry = oBin.ReadString
            sExchange = oBin.ReadString
            ' The Int32 is cast back with no range check, so an unknown stored number becomes an
            ' enum value with no named member.
            nSymbolType = CType(oBin.ReadInt32, enuSymbolType)
            sUnderlyer = oBin.ReadString
            dblPriceFactor = oBin.ReadDouble
            dblMargin = oBin.ReadDouble
            fExchangeRate = oBin.ReadSingle
            nCurrencyIndicator = CType(oBin.ReadInt32, enuGlobalCurrencyIndicator)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Parameter order differs from the field and stream order: sUnderlyer comes second here, so
    ''' positional callers must follow this signature.
    ''' </summary>
    Public Sub Initialize(sSymbol As String, sUnderlyer As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType,
                          dblPriceFactor As Double, dblMargin As Double, fExchangeRate As Single, nCurrencyIndicator As enuGlobalCurrencyIndicator)
        Dim sNativeInfo As String = String.Empty
        Try
            Me.sSymbol = sSymbol
            Me.sCountry = sCountry
            Me.sExchange = sExchange
            Me.nSymbolType = nSymbolType
            Me.sUnderlyer = sUnderlyer
            Me.dblPriceFactor = dblPriceFactor
            Me.dblMargin = dblMargin
            Me.fExchangeRate = fExchangeRate
            Me.nCurrencyIndicator = nCurrencyIndicator
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the fields to Initialize in its parameter order, with sUnderlyer second. The copy
    ''' shares the string references, and Clone returns Nothing if a caught exception interrupts it.
    ''' </summary>
    Public Function Clone() As CSymbolX
        Dim sNativeInfo As String = String.Empty
        Try
            Dim [oR] As New CSymbolX

            [oR].Initialize(sSymbol, sUnderlyer, sCountry, sExchange, nSymbolType, dblPriceFactor, dblMargin, fExchangeRate, nCurrencyIndicator)

            Clone = [oR]
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
End Class
