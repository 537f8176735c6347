Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70

''' <summary>
''' The busy cursor that goMouse shows while the program works.
''' Busy and Done come in pairs and may nest: the wait cursor stays up until the Done of the
''' first Busy.
''' </summary>
<ComClass("85AEC40E-1CD8-4AAD-87D1-A548D097D3AF", "AB8FAAB7-73DE-46D1-A120-EB3F1892C190")> Public Class CBusy

    Private mnBusyCount As Integer
    ''' <summary>
    ''' The form that was active at the first Busy; it shows the wait cursor until the last Done.
    ''' </summary>
    Private moBusyForm As Form

    ''' <summary>
    ''' True while something is dragged with the mouse on a chart (a trade plan's chevron); the one
    ''' that drags clears it on the drop.
    ''' </summary>
    Public Property Dragging() As Boolean

    ''' <summary>
    ''' Shows the wait cursor over the active form, and over the program while it works.
    ''' </summary>
    Public Sub Busy()
        Dim sNativeInfo As String = String.Empty

        Try
            mnBusyCount = mnBusyCount + 1
            If mnBusyCount = 1 Then
                moBusyForm = Form.ActiveForm
                If Not moBusyForm Is Nothing AndAlso Not moBusyForm.InvokeRequired Then
                    moBusyForm.UseWaitCursor = True
                End If
            End If
            Cursor.Current = Cursors.WaitCursor
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Ends one Busy; the last one gives the form and the program their own cursor back. A Done
    ''' without a Busy does nothing.
    ''' </summary>
    Public Sub Done()
        Dim sNativeInfo As String = String.Empty

        Try
            If mnBusyCount = 0 Then Exit Sub
            mnBusyCount = mnBusyCount - 1
            If mnBusyCount > 0 Then Exit Sub

            If Not moBusyForm Is Nothing AndAlso Not moBusyForm.IsDisposed AndAlso Not moBusyForm.InvokeRequired Then
                moBusyForm.UseWaitCursor = False
            End If
            moBusyForm = Nothing
            Cursor.Current = Cursors.Default
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
