Imports C1.Win.C1TrueDBGrid
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The expanded view of a virtual stop's parameters: the trade plan editor's own parameter view
''' in a larger grid, edited through the editor's handlers, so its changes follow the same rules.
''' </summary>
Public Class frmStopParameters
    Inherits VTBase70.frmBase

    Private mdelBeforeColUpdate As EventHandler(Of BeforeColUpdateEventArgs)
    Private mdelAfterColUpdate As EventHandler(Of ColEventArgs)
    Private mdelMouseUp As MouseEventHandler

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Stop Parameters")
        Me.cmdClose.Text = TL("&Close")
    End Sub

    ''' <summary>
    ''' Binds dvStopParams and joins the grid's edits and clicks to the given handlers until the
    ''' window closes.
    ''' </summary>
    Friend Sub Initialize(ByVal dvStopParams As DataView, ByVal delBeforeColUpdate As EventHandler(Of BeforeColUpdateEventArgs),
                          ByVal delAfterColUpdate As EventHandler(Of ColEventArgs), ByVal delMouseUp As MouseEventHandler)
        mdelBeforeColUpdate = delBeforeColUpdate
        mdelAfterColUpdate = delAfterColUpdate
        mdelMouseUp = delMouseUp

        CGrid.InitGrid(tdbStopParams)
        tdbStopParams.AllowUpdate = True
        tdbStopParams.Splits(0).DisplayColumns("Parameter Name").Locked = True
        tdbStopParams.Splits(0).DisplayColumns("StopName").Visible = False
        tdbStopParams.Splits(0).DisplayColumns("Parameter Num").Visible = False
        tdbStopParams.SetDataBinding(dvStopParams, "", True)

        AddHandler tdbStopParams.BeforeColUpdate, mdelBeforeColUpdate
        AddHandler tdbStopParams.AfterColUpdate, mdelAfterColUpdate
        AddHandler tdbStopParams.MouseUp, mdelMouseUp
    End Sub

    Private Sub frmStopParameters_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Dim sCookie As String = String.Empty
        Try
            tdbStopParams.UpdateData()
            RemoveHandler tdbStopParams.BeforeColUpdate, mdelBeforeColUpdate
            RemoveHandler tdbStopParams.AfterColUpdate, mdelAfterColUpdate
            RemoveHandler tdbStopParams.MouseUp, mdelMouseUp
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

End Class
