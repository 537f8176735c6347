Imports VTBase70.modLocalize
Imports VTBase70.modOTError

''' <summary>
''' Progress window of a long run (the option finder's search): a message, a bar from the minimum
''' to the maximum given to Initialize, and a Cancel button that raises OnCancel.
''' </summary>
Friend Class frmProgress
    Inherits VTBase70.frmBase

    Friend Event OnCancel(ByVal oForm As frmProgress)

    Protected Overrides Sub TranslateForm()
        Me.cmdCancel.Text = TL("&Cancel")
    End Sub

    ''' <summary>
    ''' Sets the bar's range and the caption. The window whose handle is hOwner (when it is one of
    ''' the program's forms) owns this one, so it stays above it. bCancel shows the Cancel button.
    ''' </summary>
    Friend Sub Initialize(ByVal nMin As Integer, ByVal nMax As Integer, ByVal hOwner As IntPtr, ByVal sCaption As String, ByVal bCancel As Boolean)
        Dim oOwner As Form

        Me.prgProgress.Minimum = nMin
        Me.prgProgress.Maximum = nMax
        Me.prgProgress.Value = nMin
        Me.Text = sCaption
        Me.cmdCancel.Visible = bCancel

        oOwner = TryCast(Control.FromHandle(hOwner), Form)
        If oOwner IsNot Nothing Then
            Me.Owner = oOwner
            Me.StartPosition = FormStartPosition.CenterParent
        End If
    End Sub

    Friend WriteOnly Property Message() As String
        Set(ByVal sValue As String)
            Me.lblMessage.Text = sValue
            Me.lblMessage.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Moves the bar to nValue, kept within its range.
    ''' </summary>
    Friend Sub UpdateProgress(ByVal nValue As Integer)
        Me.prgProgress.Value = Math.Max(Me.prgProgress.Minimum, Math.Min(Me.prgProgress.Maximum, nValue))
        Me.prgProgress.Refresh()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sNativeInfo As String = String.Empty
        Try
            Me.cmdCancel.Enabled = False
            RaiseEvent OnCancel(Me)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
