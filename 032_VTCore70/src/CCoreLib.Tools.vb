Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70
Imports FenreTec.modNSDataMain

''' <summary>
''' The core's Tools menu: its items' state on opening, Tools > Import Prior Settings and Tools >
''' Options.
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

    ''' <summary>
    ''' Tools > Options: shows the program-wide settings and, on OK, saves them and puts the data
    ''' store and the custom groups on the folders given.
    ''' </summary>
    Public Sub mnuToolsOptionsClick() Implements IVTMDIMain.mnuToolsOptionsClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sSource As String = goGlobals.goIni.LoadData(INI_SECTION_DATA, INI_ITEM_DATA_SOURCE, DEFAULT_DATA_SOURCE)
            Dim sFolder As String = goGlobals.goIni.LoadData(INI_SECTION_DATA, INI_ITEM_CSV_FOLDER, IO.Path.Combine(msAppPath, "Data", "CSV"))
            Using oForm As New frmOptions(sSource, sFolder, GroupsLocation)
                If oForm.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub
                goGlobals.goIni.SaveData(INI_SECTION_DATA, INI_ITEM_DATA_SOURCE, oForm.DataSource)
                goGlobals.goIni.SaveData(INI_SECTION_DATA, INI_ITEM_CSV_FOLDER, oForm.CSVFolder)
                goGlobals.goIni.SaveData(INI_SECTION_GROUPS, INI_ITEM_GROUPS_LOCATION, oForm.GroupsFolder)
                SetDataStore(oForm.DataSource, oForm.CSVFolder)
                goGroupsManager.Initialize(oForm.GroupsFolder)
                goGroupsManager.Refresh()
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
