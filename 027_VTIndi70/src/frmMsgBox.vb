' Shows a modal message box that closes itself after a timeout. Activate_Form estimates how many
' lines the caption will wrap to and sizes the label, the form and the OK button from that count.
' It then records the start time in mfTimer and the limit in mnTimeoutNumSec, enables the timer
' and blocks in ShowDialog. Each timer tick compares elapsed seconds with the limit, and either
' updates the countdown label or closes the form. The OK button closes it at once.
Imports System.Runtime.InteropServices
Imports VTBase70

Public Class frmMsgBox
    ''' <summary>
    ''' Limit in whole seconds. Activate_Form sets it before the timer starts, and tmrElapsed_Tick
    ''' reads it.
    ''' </summary>
    Private mnTimeoutNumSec As Short
    ''' <summary>
    ''' Value of DateAndTime.Timer, in seconds since midnight, when the box was shown.
    ''' </summary>
    Private mfTimer As Double

    Public Sub Activate_Form(ByVal sTitle As String, ByVal sCaption As String, ByVal nTimeout As Short)

        Dim sNativeInfo As String = String.Empty
        Try
            Dim fLineHght As Single
            Dim fTitleHght As Single
            Dim nLines As Integer
            Dim nLastLinePos As Integer
            Dim nLoopCtr As Integer
            Dim objGraphics As System.Drawing.Graphics = Nothing
            Dim szFrmSize As SizeF
            Try
                objGraphics = CreateGraphics()
                Me.Text = sTitle
                ' Width of the whole caption as a single line. It is used later to shrink the
                ' label for short messages.
                szFrmSize = objGraphics.MeasureString(sCaption, Font)
                fLineHght = objGraphics.MeasureString("A", Font).Height
                fTitleHght = SystemInformation.CaptionHeight
                nLines = 2
                nLastLinePos = 0

                ' Counts a line at each carriage return, and also when the text since the last
                ' break would be wider than lblMessage. For the caption "Hi", a return, then
                ' "there", with both parts narrow: the return at position 3 gives nLines 3, and
                ' the check below adds one more, giving 4.
                For nLoopCtr = 1 To Len(sCaption)
                    If Asc(Mid(sCaption, nLoopCtr, 1)) = System.Windows.Forms.Keys.Return Then
                        nLines = nLines + 1
                        nLastLinePos = nLoopCtr
                    ElseIf objGraphics.MeasureString(Mid(sCaption, nLastLinePos + 1, (nLoopCtr - nLastLinePos)), Font).Width >
                            lblMessage.Width Then
                        nLines = nLines + 1
                        nLastLinePos = nLoopCtr
                    End If
                Next
                ' One more line is added only when at least one break was found.
                If nLastLinePos > 0 Then
                    nLines = nLines + 1
                End If
                lblMessage.Text = sCaption
                ' Label height is the line count times the height of one measured character.
                lblMessage.Height = CInt(CSng(nLines*fLineHght))
                ' The label shrinks only for captions narrower than it, but never below twice the
                ' OK button's width. For example, a caption 120 wide with a label of 300 and a
                ' button of 75 becomes 150.
                If szFrmSize.Width < lblMessage.Width Then
                    If szFrmSize.Width < (cmdOK.Width*2) Then
                        lblMessage.Width = CInt((cmdOK.Width*2))
                    Else
                        lblMessage.Width = CInt(szFrmSize.Width)
                    End If
                End If
                ' Form width is set to the label's right edge. The button is then centered in the
                ' resulting client area.
                Me.Width = CInt((lblMessage.Left + lblMessage.Width))
                cmdOK.Left = CInt((Me.ClientRectangle.Width - cmdOK.Width)/2)
                ' Leaves a gap one button high between the label and the button.
                cmdOK.Top = CInt((lblMessage.Top + lblMessage.Height + cmdOK.Height))
                ' Adds the caption bar height and enlarges the total by 20 percent.
                Me.Height = CInt(((fTitleHght + cmdOK.Top + cmdOK.Height)*1.2))
                ' The countdown label is placed at the client area's bottom-right corner, using
                ' the size of three digits.
                szFrmSize = objGraphics.MeasureString("000", Font)
                lblElapsed.Left = CInt((Me.ClientRectangle.Width - szFrmSize.Width))
                lblElapsed.Top = CInt((Me.ClientRectangle.Height - szFrmSize.Height))
                mnTimeoutNumSec = nTimeout
                ' The start time is stored before the timer is enabled, so the first tick has a
                ' baseline.
                mfTimer = DateAndTime.Timer
                tmrElapsed.Enabled = True
                Me.TopMost = True
                ' Blocks until the form closes. The Finally block therefore disposes the graphics
                ' only after the dialog ends.
                Me.ShowDialog()

            Catch ex As Exception
                Call modOTError.LogError(ex, Err.Number, Err.Description, True)
            Finally
                If objGraphics IsNot Nothing Then objGraphics.Dispose()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click

        Dim sNativeInfo As String = String.Empty
        Try
            Try
                Try
                    ' Closing the form returns control from ShowDialog in Activate_Form.
                    Me.Close()

                Catch ex As Exception
                    Call modOTError.LogError(ex, Err.Number, Err.Description, True)
                End Try

            Catch ex As Exception
                Call modOTError.LogError(ex, Err.Number, Err.Description, True)
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    Private Sub tmrElapsed_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles tmrElapsed.Tick

        Dim sNativeInfo As String = String.Empty
        Try
            Try
                Try
                    ' Timer restarts from 0 at midnight, so a negative difference gains a day.
                    Dim fElapsedSecs As Double = DateAndTime.Timer - mfTimer
                    If fElapsedSecs < 0 Then fElapsedSecs = fElapsedSecs + 86400
                    ' With a 10-second limit, 2.7 seconds elapsed shows "8". The form closes on
                    ' the first tick after more than 10 seconds, so "0" can appear first.
                    If fElapsedSecs > mnTimeoutNumSec Then
                        Me.Close()
                    Else
                        lblElapsed.Text = CStr(mnTimeoutNumSec - Fix(fElapsedSecs))
                    End If

                Catch ex As Exception
                    Call modOTError.LogError(ex, Err.Number, Err.Description, True)
                End Try

            Catch ex As Exception
                Call modOTError.LogError(ex, Err.Number, Err.Description, True)
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

End Class
