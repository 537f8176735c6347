Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70

''' <summary>
''' Helpers shared by the parts. The callers call them on the class (CUtility.ReverseColor);
''' goGlobals.Utility holds an instance too.
''' </summary>
<ComClass("E19EDEEC-7ADB-42CC-A333-C24D09B2D6CE", "1FF2E2C2-909C-42FF-ABF4-5ACE46250C85")> Public Class CUtility

    ''' <summary>
    ''' The file type of a saved strategy.
    ''' </summary>
    Private Const STRATEGY_EXTENSION As String = ".ots"

    ''' <summary>
    ''' lColor with its red and blue bytes swapped, turning &amp;HAARRGGBB (Color.ToArgb) into
    ''' &amp;HAABBGGRR (the OLE and GDI order) and back. The top byte and green stay as they are, so
    ''' applying it twice gives lColor again.
    ''' </summary>
    Public Shared Function ReverseColor(ByVal lColor As Integer) As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            ReverseColor = (lColor And &HFF00FF00) Or ((lColor And &HFF) << 16) Or ((lColor >> 16) And &HFF)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Maps the point (fFromX, fFromY) of tFromScale onto tToScale, e.g. prices to pixels or
    ''' pixels back to TBO and price. A point at a given share of the width and height of one
    ''' scale lands at the same share of the other; a negative height turns the Y axis over.
    ''' bFromLogScale and bToLogScale tell whether that scale's Y axis is logarithmic: its values
    ''' are then spaced by their logarithm. A log axis that takes in zero or a negative value is
    ''' spaced linearly instead. X is always linear.
    ''' </summary>
    Public Shared Sub ScaleCoordinates(ByVal tFromScale As tScale, ByVal bFromLogScale As Boolean, ByVal tToScale As tScale, ByVal bToLogScale As Boolean, ByVal fFromX As Single, ByVal fFromY As Single, ByRef fToX As Single, ByRef fToY As Single)
        Dim sNativeInfo As String = String.Empty
        Dim dShareX As Double
        Dim dShareY As Double

        Try
            If tFromScale.fWidth <> 0 Then
                dShareX = (fFromX - tFromScale.fOriginX) / tFromScale.fWidth
            End If
            If CanLogScale(tFromScale, bFromLogScale) AndAlso fFromY > 0 Then
                dShareY = (Math.Log10(fFromY) - Math.Log10(tFromScale.fOriginY)) / (Math.Log10(tFromScale.fOriginY + tFromScale.fHeight) - Math.Log10(tFromScale.fOriginY))
            ElseIf tFromScale.fHeight <> 0 Then
                dShareY = (fFromY - tFromScale.fOriginY) / tFromScale.fHeight
            End If

            fToX = CSng(tToScale.fOriginX + dShareX * tToScale.fWidth)
            If CanLogScale(tToScale, bToLogScale) Then
                fToY = CSng(10 ^ (Math.Log10(tToScale.fOriginY) + dShareY * (Math.Log10(tToScale.fOriginY + tToScale.fHeight) - Math.Log10(tToScale.fOriginY))))
            Else
                fToY = CSng(tToScale.fOriginY + dShareY * tToScale.fHeight)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' True when tScale's Y axis is to be spaced by logarithm: bLogScale is set, and both ends
    ''' of the axis are positive and differ.
    ''' </summary>
    Private Shared Function CanLogScale(ByVal tScale As tScale, ByVal bLogScale As Boolean) As Boolean
        CanLogScale = bLogScale AndAlso tScale.fOriginY > 0 AndAlso (tScale.fOriginY + tScale.fHeight) > 0 AndAlso tScale.fHeight <> 0
    End Function

    ''' <summary>
    ''' A value of a bar that is still forming, sized to the part of its session gone by: fPrevValue
    ''' at the session's open, fCurValue at its close, and in between by the share of the session
    ''' that had passed at dLastTick. The session's open and close are those of dDate's trade date
    ''' in oTradePeriod; only the time of day of dLastTick counts. With no last tick, or no session
    ''' for dDate, it is fCurValue.
    ''' </summary>
    Public Shared Function CalculateTimeRatio(ByVal oTradePeriod As INSTradePeriodPC, ByVal dDate As Date, ByVal dLastTick As Date, ByVal fPrevValue As Single, ByVal fCurValue As Single) As Single
        Dim sNativeInfo As String = String.Empty
        Dim dOpen As Date
        Dim dClose As Date
        Dim fSessionSeconds As Double
        Dim fElapsedSeconds As Double
        Dim fRatio As Double

        Try
            CalculateTimeRatio = fCurValue
            If oTradePeriod Is Nothing OrElse dLastTick < #1/2/1970# Then Exit Function

            ' The open is found from the date alone, and the close from that open, so both belong
            ' to the same session.
            dOpen = oTradePeriod.MakeOpenDate(dDate)
            If dOpen < #1/2/1970# Then Exit Function
            dClose = oTradePeriod.MakeCloseDate(dOpen)
            fSessionSeconds = (dClose - dOpen).TotalSeconds
            If fSessionSeconds <= 0 Then Exit Function

            ' A session that runs past midnight has its open later in the day than a tick after
            ' midnight; a day is added then. A tick before the open of a day session also gets
            ' the day added, and so counts as after the close.
            fElapsedSeconds = (dLastTick.TimeOfDay - dOpen.TimeOfDay).TotalSeconds
            If fElapsedSeconds < 0 Then fElapsedSeconds += TimeSpan.FromDays(1).TotalSeconds

            fRatio = Math.Min(1.0#, fElapsedSeconds / fSessionSeconds)
            CalculateTimeRatio = CSng(fPrevValue + (fCurValue - fPrevValue) * fRatio)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The closes of oDP's bars dated from dStartDate through dEndDate, oldest first, in afData.
    ''' With no such bar afData is empty.
    ''' </summary>
    Public Shared Sub GetDataSetByDateRange(ByVal oDP As CNSDPBase, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef afData() As Single)
        Dim sNativeInfo As String = String.Empty
        Dim colData As New List(Of Single)
        Dim nRec As Integer
        Dim dDate As Date

        Try
            If Not oDP Is Nothing Then
                For nRec = 0 To oDP.NumRec - 1
                    dDate = oDP.Date(nRec)
                    If dDate > dEndDate Then Exit For
                    If dDate >= dStartDate Then colData.Add(oDP.Close(nRec))
                Next nRec
            End If
            afData = colData.ToArray()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The change of the close of bar lRec from the bar before it, in price (fNet) and in percent
    ''' of the earlier close (fNetPct, 2.5 for 2.5%). lRec -1 is the last bar. Both are 0 when
    ''' there is no DP, no earlier bar, or an earlier close of 0.
    ''' </summary>
    Public Shared Sub CalculateNetChange(ByVal oDP As CNSDPBase, ByVal lRec As Integer, ByRef fNet As Single, ByRef fNetPct As Single)
        Dim sNativeInfo As String = String.Empty
        Dim fPrevClose As Single

        Try
            fNet = 0
            fNetPct = 0
            If oDP Is Nothing Then Exit Sub
            If lRec = -1 Then lRec = oDP.NumRec - 1
            If lRec < 1 Or lRec >= oDP.NumRec Then Exit Sub

            fPrevClose = oDP.Close(lRec - 1)
            If fPrevClose = 0 Then Exit Sub
            fNet = oDP.Close(lRec) - fPrevClose
            fNetPct = 100 * fNet / fPrevClose
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' A volume as a whole number with thousands separators, e.g. 1234567 as "1,234,567" (the
    ''' separator is the user's).
    ''' </summary>
    Public Shared Function FormatVolume(ByVal fVolume As Single) As String
        Dim sNativeInfo As String = String.Empty

        Try
            FormatVolume = Format(fVolume, "#,##0")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The bare name of a strategy, as its file under Strategies is named without ".ots": a path
    ''' in front is dropped, so is the ".ots" behind, and the blanks around it.
    ''' E.g. "C:\VT\Strategies\Swing.ots" gives "Swing".
    ''' </summary>
    Public Shared Function CleanStrategyNameEx(ByVal sStrategy As String) As String
        Dim sNativeInfo As String = String.Empty
        Dim sName As String

        Try
            If sStrategy Is Nothing Then
                CleanStrategyNameEx = String.Empty
                Exit Function
            End If
            sName = sStrategy.Trim
            sName = sName.Substring(sName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
            If sName.EndsWith(STRATEGY_EXTENSION, StringComparison.OrdinalIgnoreCase) Then
                sName = sName.Substring(0, sName.Length - STRATEGY_EXTENSION.Length)
            End If
            CleanStrategyNameEx = sName.Trim
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Keeps the form whose window is hWnd above all other windows (bTopMost True) or lets it go
    ''' back among them (False). A handle that is no form of this program is left alone.
    ''' </summary>
    Public Shared Sub MakeWindowStayOnTop(ByVal hWnd As IntPtr, ByVal bTopMost As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim oForm As Form

        Try
            oForm = TryCast(Control.FromHandle(hWnd), Form)
            If Not oForm Is Nothing Then oForm.TopMost = bTopMost
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens sFile the way the desktop opens it (a document in its program, a web address in the
    ''' browser), as the Windows call of this name does: sOperation is the verb ("open", "print";
    ''' Nothing for the default), sParameters the arguments, sDirectory the working folder, and
    ''' nShowCmd the window's state (0 hidden, 2 minimized, 3 maximized, other values normal).
    ''' hWnd, the owner window, has no use here.
    ''' </summary>
    Public Shared Sub ShellExecute(ByVal hWnd As Integer, ByVal sOperation As String, ByVal sFile As String, ByVal sParameters As String, ByVal sDirectory As String, ByVal nShowCmd As Integer)
        Dim sNativeInfo As String = String.Empty
        Dim oStartInfo As ProcessStartInfo

        Try
            oStartInfo = New ProcessStartInfo(sFile)
            oStartInfo.UseShellExecute = True
            If Len(sOperation) > 0 Then oStartInfo.Verb = sOperation
            If Len(sParameters) > 0 Then oStartInfo.Arguments = sParameters
            If Len(sDirectory) > 0 Then oStartInfo.WorkingDirectory = sDirectory
            Select Case nShowCmd
                Case 0
                    oStartInfo.WindowStyle = ProcessWindowStyle.Hidden
                Case 2
                    oStartInfo.WindowStyle = ProcessWindowStyle.Minimized
                Case 3
                    oStartInfo.WindowStyle = ProcessWindowStyle.Maximized
                Case Else
                    oStartInfo.WindowStyle = ProcessWindowStyle.Normal
            End Select
            Process.Start(oStartInfo)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
