' Shows an alert window with a translated title and message, and can count down and close itself.
' ShowAlert sets the text and mode flags and then calls Show, which raises Load. Load reads
' mbSignal and mbLong to pick the visible picture and the window size, so the flags must be set
' before Show. A positive timeout starts tmrElapsed, whose ticks update the remaining seconds and
' close the form when time runs out.
Option Strict Off
Option Explicit On

Imports VTBase70.modLocalize
Imports VTBase70.modOTError

Public Class frmAlert
    Inherits VTBase70.frmBase

    Private Const PRICE_MESSAGE_WIDTH As Short = 264
    Private Const SIGNAL_FORM_HEIGHT As Short = 128
    ''' <summary>
    ''' Price alerts are 18 pixels taller than signal alerts, since they show the widened message
    ''' label instead of a picture.
    ''' </summary>
    Private Const PRICE_FORM_HEIGHT As Short = 128 + 18
    Private Const FORM_WIDTH As Short = 292

    Private mbSignal As Boolean
    Private mbLong As Boolean
    ''' <summary>
    ''' Seconds since midnight when the countdown started, read from Timer in ShowAlert.
    ''' </summary>
    Private mfTimer As Single
    Private mnTimeoutNumSec As Integer

    Private Declare Function FlashWindow Lib "user32" Alias "FlashWindow" (ByVal hWnd As Integer, ByVal bInvert As Integer) As Integer
    ''' <summary>
    ''' Flipped on each flash tick so the back colour alternates.
    ''' </summary>
    Private zflg As Boolean

    ' form captions
    Protected Overrides Sub TranslateForm()
        fraAlertMessage.Text = TL("Alert Details")
        cmdClose.Text = TL("&Close")

        'tooltips
        ttMain.SetToolTip(lblMessage, TL("Alert Detils"))
        ttMain.SetToolTip(cmdClose, TL("Close Alert"))
    End Sub

    Private Sub frmAlert_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sNatStack As String = String.Empty

        Try
            ' A signal alert shows picLong or picShort depending on mbLong. A price alert widens
            ' the message label instead.
            If mbSignal Then
                picLong.Visible = (mbLong)
                picShort.Visible = (mbLong = False)
                Size = New System.Drawing.Size(FORM_WIDTH, SIGNAL_FORM_HEIGHT)
            Else
                lblMessage.Width = PRICE_MESSAGE_WIDTH
                Size = New System.Drawing.Size(FORM_WIDTH, PRICE_FORM_HEIGHT)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatStack, True)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Dim sNatStack As String = String.Empty

        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatStack, True)
        End Try
    End Sub

    Private Sub tmrElapsed_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrElapsed.Tick
        Dim sNatStack As String = String.Empty

        Try
            Dim dSec As Double
            dSec = CSng(Microsoft.VisualBasic.DateAndTime.Timer) - mfTimer
            ' Timer restarts at midnight, so a negative difference is wrapped. For example, a
            ' start at 86395 and a current value of 5 give -86390 + 86400 = 10 seconds.
            If dSec < 0 Then dSec = dSec + 86400

            ' The form closes only when the elapsed time is strictly greater than the timeout.
            ' With a 30-second timeout and 12.7 seconds elapsed, the label shows 30 - 12 = 18.
            If dSec > mnTimeoutNumSec Then
                ' time out
                Me.Close()
            Else
                ' update label
                lblElapsed.Text = mnTimeoutNumSec - Fix(dSec)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatStack, True)
        End Try
    End Sub

    Private Sub tmrFlash_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrFlash.Tick
        Dim sNatStack As String = String.Empty

        Try
            'Make the form caption flash
            zflg = Not (zflg)
            ' The whole form background alternates between the active-caption colour and the
            ' control colour.
            Me.BackColor = If(zflg, SystemColors.ActiveCaption, SystemColors.Control)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatStack, True)
        End Try
    End Sub

    Public Sub ShowAlert(ByVal sFormTitle As String, ByVal sMessage As String, ByVal nTimeout As Integer)
        Dim sNatStack As String = String.Empty

        Try
            Me.Text = TL(sFormTitle)
            lblMessage.Text = TL(sMessage)

            mbSignal = False
            mbLong = False
            Me.Show()

            ' A timeout of zero or less leaves lblElapsed hidden and the form open until the user
            ' closes it.
            If (nTimeout > 0) Then
                'setup timer 
                mnTimeoutNumSec = nTimeout
                mfTimer = CSng(Microsoft.VisualBasic.DateAndTime.Timer)
                lblElapsed.Text = mnTimeoutNumSec.ToString()
                lblElapsed.Visible = True
                tmrElapsed.Enabled = True
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatStack, False)
        End Try
    End Sub

End Class
