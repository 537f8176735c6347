Imports VTBase70
Imports System.Runtime.InteropServices

''' <summary>
''' Shows where a plan's virtual stop stands: the price it is tested against, its value and its
''' level.
''' </summary>
Friend Class frmVirtualStopDetails
    Inherits VTBase70.frmBase

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Virtual Stop Details")
        Me.lblStopPrice.Text = TL("Stop price:")
        Me.lblStopValue.Text = TL("Stop value:")
        Me.lblStopLevel.Text = TL("Stop level:")
        Me.cmdClose.Text = TL("&Close")
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim sNFE As String = String.Empty
        Try
            Me.Close()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the window with the stop's figures and shows it.
    ''' </summary>
    Friend Sub ShowStopDetails(ByVal sStopName As String, ByVal dStopPrice As Double, ByVal dStopValue As Double, ByVal sngStopLevel As Single)
        Me.lblStopName.Text = sStopName
        Me.txtStopPrice.Text = dStopPrice.ToString()
        Me.txtStopValue.Text = dStopValue.ToString()
        Me.txtStopLevel.Text = sngStopLevel.ToString()
        Me.Show()
    End Sub

End Class
