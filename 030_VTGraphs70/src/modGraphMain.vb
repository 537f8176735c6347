Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' Shared helpers for the graph library: a one-time load of the alert texture, and date/TBO
''' conversion using either the data's own timeframe or the periodicity and compression chosen in
''' settings.
''' </summary>
Module modGraphMain

    Public Const BOX_DIM As Short = 3
    Public Const SELECTEDCOLOR As Integer = &HFFFFFF40

    ''' <summary>
    ''' Appended directly to AppPath, so it must keep its leading backslash.
    ''' </summary>
    Public Const BITMAPPATH As String = "\Textures\AlertGraph.bmp"
    Public Const BITMAPSIZE As Short = 32
    Friend Const PROJECT_NAME As String = "Graph Library"

    Sub Main()

        Dim sSource As String = String.Empty

        ' The When filter runs before the stack unwinds, which is when
        ' Marshal.GetExceptionPointers still describes the faulting context; sSource is passed to
        ' the filter and then added to the logged stack trace.
        Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, True)
        End Try

    End Sub

    ''' <summary>
    ''' A texture handle of -1 means not loaded yet; the caller keeps the handle ByRef, so the
    ''' bitmap is loaded only on the first call. Magenta in OLE (BGR) form is &amp;H00FF00FF; OR
    ''' with &amp;HFF000000 sets the high byte, giving &amp;HFFFF00FF.
    ''' </summary>
    Public Sub InitTexture(ByVal oPicture As IOTPicture, ByRef lTexture As Integer)

        If lTexture = -1 Then

            lTexture = oPicture.LoadTexture(VTUtility70.modAppUtils.AppPath & BITMAPPATH, BITMAPSIZE, System.Drawing.ColorTranslator.ToOle(Color.Magenta) Or &HFF000000)

        End If

    End Sub

    ''' <summary>
    ''' Converts a TBO to a date.  The time value of the result will be set to 0 (midnight).
    ''' </summary>
    ''' <param name="fTBO">The TBO.</param>
    ''' <param name="oDp">The OTDP repository for conversion.</param>
    ''' <param name="bShowAcrossTimeframes">TRUE if the system is mapping across the timeline.</param>
    ''' <param name="nPeriodInSettings">The specific periodicity for conversion, if not mapping across.  Not used otherwise.</param>
    ''' <param name="nCompressionInSettings">The compression to use if not set on the IOTDP object.  Not used otherwise.</param>
    ''' <returns>The date converted from the TBO</returns>
    Friend Function ConvertTBOToDate(ByVal fTBO As Single, ByVal oDp As IOTDP, ByVal bShowAcrossTimeframes As Boolean, ByVal nPeriodInSettings As enuPeriodicity, ByVal nCompressionInSettings As Short) As Date

        Dim dResult As Date
        Dim nCompression As Short

        ' When mapping across timeframes, the settings arguments are ignored and the data's own
        ' periodicity and compression are used.
        If bShowAcrossTimeframes = True Then
            ' CInt rounds to the nearest whole number, with halves going to the even one: 2.5
            ' becomes 2, 3.5 becomes 4.
            dResult = oDp.ConvertTBOToDate(CInt(fTBO), oDp.Periodicity, oDp.Compression)
        Else
            ' A compression of 0 in settings falls back to the data's compression. IIf evaluates
            ' both branches, so oDp.Compression is always read and oDp must not be Nothing here.
            nCompression = CShort(IIf(nCompressionInSettings <> 0, nCompressionInSettings, oDp.Compression))
            dResult = oDp.ConvertTBOToDate(CInt(fTBO), nPeriodInSettings, nCompression)
        End If

        Return dResult

    End Function

    ''' <summary>
    ''' Converts a date to a TBO.
    ''' </summary>
    ''' <param name="dDate">The date to convert.</param>
    ''' <param name="oDp">The OTDP repository for conversion.</param>
    ''' <param name="bShowAcrossTimeframes">TRUE if the system is mapping across the timeline.</param>
    ''' <param name="nPeriodInSettings">The specific periodicity for conversion, if not mapping across.  Not used otherwise.</param>
    ''' <param name="nCompressionInSettings">The compression to use if not set on the IOTDP object.  Not used otherwise.</param>
    ''' <returns>The TBO number.</returns>
    Friend Function ConvertDateToTBO(ByVal dDate As Date, ByVal oDp As IOTDP, ByVal bShowAcrossTimeframes As Boolean, ByVal nPeriodInSettings As Int32, ByVal nCompressionInSettings As Short) As Single

        Dim fZ As Single

        If bShowAcrossTimeframes = True Then
            fZ = oDp.ConvertDateToTBO(dDate, oDp.Periodicity, oDp.Compression)
        Else
            Dim nCompression As Short = CShort(IIf(nCompressionInSettings <> 0, nCompressionInSettings, oDp.Compression))
            ' The periodicity arrives as Int32 and is cast to enuPeriodicity; no range check is
            ' made on the value.
            fZ = oDp.ConvertDateToTBO(dDate, CType(nPeriodInSettings, enuPeriodicity), nCompression)
        End If

        Return fZ

    End Function

End Module
