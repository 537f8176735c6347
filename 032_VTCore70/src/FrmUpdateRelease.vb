' Shows a modal prompt offering to run the updater for a new release or pre-release, and reports
' the user's choice to the caller. UpdateRelease fills in the captions, resets the choice, shows
' the form and, once ShowDialog returns, reads the two fields that the button handlers set.
' mbUpdateNow becomes the return value. mnListIndex, the combo index saved by the remind-later
' button, is turned into a day count for nNumDays.
Option Strict Off
Option Explicit On

Imports VTBase70.modLocalize
Imports VTBase70.modOTError
Imports VTUtility70

<ComClass(frmUpdateRelease.ClassId, frmUpdateRelease.InterfaceId)> _
Public Class frmUpdateRelease
    Inherits VTBase70.frmBase
    Public Const ClassId As String = "4B473C01-A1FF-4A07-8121-CACB53A3C7E3"
    Public Const InterfaceId As String = "7F41A9F4-8A8C-40CC-967A-90BCCE27D051"

#Region " Windows Form Designer generated code "
    'This call is required by the Windows Form Designer.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Set True only by cmdUpdate_Click. UpdateRelease clears it before each ShowDialog, so a
    ''' dialog closed any other way returns False.
    ''' </summary>
    Dim mbUpdateNow As Boolean
    ''' <summary>
    ''' Written only by cmdRemindMeLater_Click and never reset by UpdateRelease, so it keeps its
    ''' value from an earlier call on the same instance. It starts at 0, which maps to 0 days.
    ''' </summary>
    Dim mnListIndex As Integer    'index to combo

    Public Function UpdateRelease(ByVal sRelease As String, ByVal bPreRelease As Boolean, ByRef nNumDays As Int32) As Boolean

        Dim sProcName As String = String.Empty

        ' An exception is caught here only when FilterNativeException returns True; otherwise it
        ' propagates to the caller.
        Try
            Text = TL("Update to %1?", sRelease)
            lblReleaseInfo.Text = TL("A new %1 is available. " & vbCrLf & "Would you like to run the updater to get '%2'?", IIf(bPreRelease, "pre-release", "release"), sRelease)
            mbUpdateNow = False
            ' Preselects index 1, which the Select Case below turns into 7 days if the user keeps
            ' it.
            cmbRemindMeLater.SelectedIndex = 1
            ' Reading Handle creates the window handle before ShowDialog runs, so the stay-on-top
            ' call has a real window to act on.
            CUtility.MakeWindowStayOnTop(Handle, True)
            ' Blocks until the form closes; the click handlers only record state, and that state
            ' is read after this returns.
            Me.ShowDialog()
            UpdateRelease = mbUpdateNow
            ' Example: remind-later pressed with index 3 selected gives nNumDays = 30. Any index
            ' outside 0 to 3, such as -1 with nothing selected, leaves the caller's nNumDays
            ' unchanged.
            Select Case mnListIndex
                Case 0
                    nNumDays = 0
                Case 1
                    nNumDays = 7
                Case 2
                    nNumDays = 14
                Case 3
                    nNumDays = 30
            End Select


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Dim sProcName As String = String.Empty

        Try
            mbUpdateNow = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    Private Sub cmdRemindMeLater_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemindMeLater.Click
        Dim sProcName As String = String.Empty

        Try
            mnListIndex = cmbRemindMeLater.SelectedIndex
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, True)
        End Try
    End Sub

    Protected Overrides Sub TranslateForm()

    End Sub

End Class
