' Keeps the settings of an ellipse, or of an arc sharing the same settings, as a 14-byte record
' after the line-base fields, with FromBinary and ToBinary mirroring one field order. The Arc flag
' is not part of the record: it only switches mnGraphType and decides which type CheckGraphType
' accepts.
Imports VTBase70
Public Class CDrawSettingsEllipse
    Inherits CDrawSettingsLineBase

    Private Const CURRENT_VERSION As Short = 3
    Friend nPeriod As enuPeriodicity
    Friend nRealLine As Byte
    Friend lTag As Integer
    Friend nChartZone As enuPCDChartZone
    Friend nCompression As Short
    Private mbArc As Boolean

    Public Sub New()
        mnStructLen = CShort(mnStructLen + 14)
        mnGraphType = enuGraphType.enuGraphTypeEllipse
        mnVersion = CURRENT_VERSION
        lTag = -1
    End Sub

    ''' <summary>
    ''' Setting True changes the graph type to Arc. Setting False leaves mnGraphType as it was, so
    ''' after True then False, CheckGraphType expects Ellipse while the type is still Arc, and it
    ''' returns False.
    ''' </summary>
    Public Property Arc() As Boolean
        Set(ByVal Value As Boolean)
            mbArc = Value
            If mbArc Then
                mnGraphType = enuGraphType.enuGraphTypeArc
            End If
        End Set
        Get
            ' If the filter accepts an exception, the exception is logged and the getter falls
            ' through, returning the Boolean default of False.
            Dim sNativeInfo As String = String.Empty
            Try
                Return mbArc
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


    Protected Overrides Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
        MyBase.FromBinary(oReader)

        nPeriod = ByteToPeriodicity(oReader.ReadByte)
        nRealLine = oReader.ReadByte
        oReader.ReadInt16()
        lTag = oReader.ReadInt32
        nChartZone = oReader.ReadInt32
        nCompression = oReader.ReadInt16
    End Sub

    Protected Overrides Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

        MyBase.ToBinary(oWriter)

        oWriter.Write(PeriodicityToByte(nPeriod))
        oWriter.Write(nRealLine)
        oWriter.Write(CShort(0))
        oWriter.Write(lTag)
        oWriter.Write(CInt(nChartZone))
        oWriter.Write(nCompression)
    End Sub

    Protected Overrides Function CheckGraphType() As Boolean
        ' A new or freshly loaded instance has mbArc False, so it validates only as an Ellipse
        ' until Arc is set.
        If mbArc Then
            Return (mnGraphType = enuGraphType.enuGraphTypeArc)
        Else
            Return (mnGraphType = enuGraphType.enuGraphTypeEllipse)
        End If
    End Function

    Protected Overrides Sub ConvertSettings()
        mnVersion = CURRENT_VERSION
    End Sub
End Class
