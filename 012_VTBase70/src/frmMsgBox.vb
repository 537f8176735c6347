' Shows a modal, topmost message dialog. It sizes its label and form around the caption and closes
' itself when OK is clicked or when the timeout has passed. Activate_Form measures the text, lays
' out the controls, records the start time in mfTimer and enables tmrElapsed, then blocks in
' ShowDialog. Each timer tick then compares the elapsed seconds with mnTimeoutNumSec and shows the
' remaining count in lblElapsed.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Public Class frmMsgBox

    Private mnTimeoutNumSec As Short
    ''' <summary>
    ''' Seconds since midnight, as returned by VB.Timer when the dialog opened.
    ''' </summary>
    Private mfTimer As Double
    
    Public Sub Activate_Form(ByVal sTitle As String, ByVal sCaption As String, ByVal nTimeout As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sngCaptionHeight, sngTextHeight As Single
            Dim nPtr As Integer
            Dim nLineCount, nLineStart As Integer
            Dim oGraphics As Graphics = Nothing
            Dim Size As SizeF

            Try
                oGraphics = CreateGraphics
                Text = sTitle

                Size = oGraphics.MeasureString(sCaption, Font)

                sngTextHeight = oGraphics.MeasureString("A", Font).Height
                sngCaptionHeight = SystemInformation.CaptionHeight
                ' The count starts at 2. It adds one for each Return character and one each time
                ' the text since the last break grows wider than the label, and that point becomes
                ' the new line start.
                nLineCount = 2

                nLineStart = 0
                For nPtr = 1 To Len(sCaption)
                    If Asc(Mid(sCaption, nPtr, 1)) = Keys.Return Then
                        nLineCount = nLineCount + 1
                        nLineStart = nPtr
                    ElseIf oGraphics.MeasureString(Mid(sCaption, nLineStart + 1, nPtr - nLineStart), Font).Width > lblMessage.Width Then
                        nLineCount = nLineCount + 1
                        nLineStart = nPtr
                    End If
                Next nPtr

                ' One more line is added when any break occurred, so wrapped or multi-line text
                ' gets extra height.
                If nLineStart > 0 Then
                    nLineCount = nLineCount + 1
                End If

                lblMessage.Text = sCaption
                lblMessage.Height = nLineCount * sngTextHeight

                ' The label only ever narrows, to fit short text, and never below twice the OK
                ' button width. For example, with a 75-wide button and 100-wide text, the label
                ' becomes 150 wide.
                If Size.Width < lblMessage.Width Then
                    If Size.Width < (cmdOK.Width * 2) Then
                        lblMessage.Width = cmdOK.Width * 2
                    Else
                        lblMessage.Width = Size.Width
                    End If
                End If

                Width = lblMessage.Left + lblMessage.Width
                cmdOK.Left = (ClientRectangle.Width - cmdOK.Width) / 2
                cmdOK.Top = lblMessage.Top + lblMessage.Height + cmdOK.Height
                Height = (sngCaptionHeight + cmdOK.Top + cmdOK.Height) * 1.2

                ' Measuring "000" sizes the countdown label for three digits, and it is pinned to
                ' the bottom-right corner of the client area.
                Size = oGraphics.MeasureString("000", Font)
                lblElapsed.Left = ClientRectangle.Width - Size.Width
                lblElapsed.Top = ClientRectangle.Height - Size.Height

                mnTimeoutNumSec = nTimeout
                mfTimer = VB.Timer()
                ' The timer must start before ShowDialog, because ShowDialog does not return until
                ' the form closes.
                tmrElapsed.Enabled = True
                TopMost = True

                ShowDialog()

                Exit Sub
            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, True)
            Finally
                If oGraphics IsNot Nothing Then oGraphics.Dispose()
            End Try
        Catch exNative As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(exNative, Err.Number, Err.Description, exNative.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim sNativeInfo As String = String.Empty
        Try
            Try
                Try
                    Me.Close()

                    Exit Sub
                Catch exInner As Exception
                    LogError(exInner, Err.Number, Err.Description, True)
                    Exit Sub
                End Try
            Catch exOuter As Exception
                LogError(exOuter, Err.Number, Err.Description, True)
                Exit Sub
            End Try
        Catch exNative As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(exNative, Err.Number, Err.Description, exNative.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub tmrElapsed_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrElapsed.Tick
        Dim sNativeInfo As String = String.Empty
        Try
            Try
                Try
                    Dim fElapsed As Double

                    fElapsed = VB.Timer() - mfTimer
                    ' VB.Timer restarts at midnight, so a negative difference gets a day's seconds
                    ' added. For example, a start of 86390 and a reading of 5 give -86385 + 86400
                    ' = 15.
                    If fElapsed < 0 Then fElapsed = fElapsed + 86400

                    ' The form closes only once the timeout is strictly exceeded. With a timeout
                    ' of 10, an elapsed time of 10.0 still shows 0 and does not close.
                    If fElapsed > mnTimeoutNumSec Then
                        Me.Close()
                        Exit Sub
                    End If

                    ' Fix drops the fraction, so with a timeout of 10 and 3.7 seconds elapsed the
                    ' label shows 7.
                    lblElapsed.Text = CStr(mnTimeoutNumSec - Fix(fElapsed))

                    Exit Sub
                Catch exInner As Exception
                    LogError(exInner, Err.Number, Err.Description, True)
                    Exit Sub
                End Try
            Catch exOuter As Exception
                LogError(exOuter, Err.Number, Err.Description, True)
                Exit Sub
            End Try
        Catch exNative As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(exNative, Err.Number, Err.Description, exNative.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
