Imports VTBase70
Imports System.Runtime.InteropServices

''' <summary>
''' Asks for the name a trade plan template is saved as ("Save As"). The name becomes the
''' template's file name, so it must be one.
''' </summary>
Friend Class frmTemplate
    Inherits VTBase70.frmBase

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Save Template As")
        Me.lblName.Text = TL("Template name:")
        Me.cmdOK.Text = TL("&OK")
        Me.cmdCancel.Text = TL("&Cancel")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sNFE As String = String.Empty
        Try
            Dim sName As String = txtName.Text.Trim()
            ' The dialog stays open until the name is one a file can have.
            If sName.Length = 0 OrElse sName.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) >= 0 Then
                epValidator.SetError(txtName, TL("Please enter a template name that can be used as a file name."))
            Else
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sNFE As String = String.Empty
        Try
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    ''' <summary>
    ''' The name entered; read it once the dialog has returned OK.
    ''' </summary>
    Friend Sub GetValues(ByRef sTemplateName As String)
        sTemplateName = txtName.Text.Trim()
    End Sub

End Class
