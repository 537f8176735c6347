' Extends the drawing-settings record with a two-point line made of two dates, two prices, style,
' width and colour. These fields are written after the base fields and read back in the same
' order.
Option Strict On
Option Explicit On

Imports System
Imports System.IO
Public MustInherit Class CDrawSettingsLineBase
	Inherits CDrawSettingsBase

#Region " Member Variables "
    Public dX1 As Date
    Public dX2 As Date
    Public fY1 As Single
    Public fY2 As Single
    Public lLineStyle As Integer         '32 bit long
    Public lLineWidth As Integer         '32 bit long
    Public lColor As Integer             '32 bit long

    Public nLenRead As Integer
#End Region

#Region " Constants "
    ''' <summary>
    ''' Bytes these fields add: two 8-byte doubles plus five 4-byte values, 16 + 20 = 36. With the
    ''' base's 4 bytes, the stored length becomes 40.
    ''' </summary>
    Protected Const LENGTH1 As Integer = 36
#End Region

    Protected Sub New()
        mnStructLen = CShort(mnStructLen + LENGTH1)
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As BinaryWriter)
        MyBase.ToBinary(oWriter)
        ' Dates are written as OLE Automation doubles, and FromBinary turns them back with
        ' Date.FromOADate.
        oWriter.Write(dX1.ToOADate)
        oWriter.Write(dX2.ToOADate)
        oWriter.Write(fY1)
        oWriter.Write(fY2)
        oWriter.Write(lLineStyle)
        oWriter.Write(lLineWidth)
        oWriter.Write(lColor)
    End Sub

    Protected Overrides Sub FromBinary(ByVal oReader As BinaryReader)
        MyBase.FromBinary(oReader)
        nLenRead = nLenRead + 4

        dX1 = Date.FromOADate(oReader.ReadDouble)
        dX2 = Date.FromOADate(oReader.ReadDouble)
        fY1 = oReader.ReadSingle
        fY2 = oReader.ReadSingle
        lLineStyle = oReader.ReadInt32
        lLineWidth = oReader.ReadInt32
        lColor = oReader.ReadInt32
    End Sub

End Class
