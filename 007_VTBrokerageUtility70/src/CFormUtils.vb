Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70

''' <summary>
''' Window helpers of the brokerage's forms.
''' </summary>
Public NotInheritable Class CFormUtils

    ''' <summary>
    ''' Makes the form whose handle is nChildHandle an owned window of the form that holds the
    ''' window nParentHandle (a chart), so it stays above it. Handles of no window of this program
    ''' leave the form as it is.
    ''' </summary>
    Public Shared Sub SetParentWindow(ByVal nParentHandle As Integer, ByVal nChildHandle As Integer)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oParent As Control = Control.FromHandle(New IntPtr(nParentHandle))
            Dim oChild As Form = TryCast(Control.FromHandle(New IntPtr(nChildHandle)), Form)
            If oParent Is Nothing OrElse oChild Is Nothing Then
                Exit Sub
            End If
            If oParent.FindForm() IsNot oChild Then
                oChild.Owner = oParent.FindForm()
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
