Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's Tools menu: its items' state on opening and Tools > Import Prior Settings.
''' </summary>
Partial Public Class CCoreLib

    ''' <summary>
    ''' The Tools menu opens: Initialize Datafeed while the feed is not connected, Disconnect while
    ''' it is, and the geometry server item that switches the server's present state.
    ''' </summary>
    Public Sub mnuToolsClick() Implements IVTMDIMain.mnuToolsClick
        Dim sNativeInfo As String = String.Empty
        Try
            If moMainUI Is Nothing Then Exit Sub
            Dim bConnected As Boolean = VTProcess70.goDataServer.RTConnected(enuService.enuServiceAll)
            moMainUI.mnuToolsInitializeDatafeedEnabled = Not bConnected
            moMainUI.mnuToolsDisconnectEnabled = bConnected
            moMainUI.UpdateMenuStatus(goGlobals.GeometryServer, False, False, False)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Tools > Import Prior Settings: copies the settings of a prior installation picked by the
    ''' user into this one.
    ''' </summary>
    Public Sub mnuToolsImportPriorSettingsClick() Implements IVTMDIMain.mnuToolsImportPriorSettingsClick
        Dim sNativeInfo As String = String.Empty
        Try
            Using frm As New frmImportSettings
                frm.Display()
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
