Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The 3-D market map's settings: its transform and user interface, made at start with the
''' preferences saved, and Edit > Map Options.
''' </summary>
Partial Public Class CCoreLib

    ''' <summary>
    ''' Makes the map's transform and user interface and loads their saved preferences; called
    ''' after the data server, which makes the licence check.
    ''' </summary>
    Private Sub InitializeMap()
        VTProcess70.goTransform = New VTProcess70.CTransform
        VTProcess70.goTransform.LoadUserPreferences(VTProcess70.goSecurity.AuthorizedRT)
        VTProcess70.goUserInterface = New CUserInterface
        VTProcess70.goUserInterface.LoadUserPreferences()
    End Sub

    ''' <summary>
    ''' Edit > Map Options: the map's properties, saved on OK.
    ''' </summary>
    Public Sub mnuEditMapOptionsClick() Implements IVTMDIMain.mnuEditMapOptionsClick
        Dim sNativeInfo As String = String.Empty
        Try
            Using frm As New frmEditMapProperties
                frm.Display()
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
