Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70
Imports FenreTec.modNSDataMain

''' <summary>
''' The core's custom groups and server settings: the groups manager on the groups folder (a
''' setting, AppPath\Groups by default); Tools > Backup / Restore / Reset Groups Location and
''' Edit > Server settings.
''' </summary>
Partial Public Class CCoreLib

    Private Const INI_SECTION_GROUPS As String = "Groups"
    Private Const INI_ITEM_GROUPS_LOCATION As String = "Location"
    Private Const INI_SECTION_SERVER As String = "Server"
    ''' <summary>
    ''' The files of the groups, one a group, as the groups manager writes them.
    ''' </summary>
    Private Const GROUP_FILES As String = "*.TXT"

    Private ReadOnly Property DefaultGroupsLocation() As String
        Get
            Return Path.Combine(msAppPath, "Groups")
        End Get
    End Property

    ''' <summary>
    ''' The folder of the custom groups, as the settings table keeps it.
    ''' </summary>
    Private ReadOnly Property GroupsLocation() As String
        Get
            Return goGlobals.goIni.LoadData(INI_SECTION_GROUPS, INI_ITEM_GROUPS_LOCATION, DefaultGroupsLocation)
        End Get
    End Property

    ''' <summary>
    ''' Sets up the groups manager on the groups folder, which it creates when missing.
    ''' </summary>
    Private Sub InitializeGroups()
        goGroupsManager = New FenreTec.CCustomGroupManager
        goGroupsManager.Initialize(GroupsLocation)
    End Sub

    ''' <summary>
    ''' A folder the user picks; empty when the dialog is cancelled.
    ''' </summary>
    Private Function PickGroupsFolder(ByVal sDescription As String) As String
        Using oDialog As New FolderBrowserDialog
            oDialog.Description = sDescription
            If oDialog.ShowDialog() <> DialogResult.OK Then Return String.Empty
            Return oDialog.SelectedPath
        End Using
    End Function

    ''' <summary>
    ''' Copies the group files of sFrom to sTo, replacing those of the same name; returns how many.
    ''' </summary>
    Private Shared Function CopyGroupFiles(ByVal sFrom As String, ByVal sTo As String) As Integer
        Dim asFiles() As String = Directory.GetFiles(sFrom, GROUP_FILES)

        Directory.CreateDirectory(sTo)
        For Each sFile As String In asFiles
            File.Copy(sFile, Path.Combine(sTo, Path.GetFileName(sFile)), True)
        Next sFile
        Return asFiles.Length
    End Function

    ''' <summary>
    ''' Tools > Backup Groups Location: copies the custom groups to a folder the user picks.
    ''' </summary>
    Public Sub mnuEditBackupGroupsLocationClick() Implements IVTMDIMain.mnuEditBackupGroupsLocationClick
        Dim sFolder As String = PickGroupsFolder(TL("The folder to copy the custom groups to"))
        If sFolder.Length > 0 Then BackupGroups(sFolder)
    End Sub

    ''' <summary>
    ''' After asking, saves the custom groups and copies their files to sFolder, replacing the
    ''' groups of the same symbol there. False when the user says no or it fails.
    ''' </summary>
    Public Function BackupGroups(ByVal sFolder As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sLocation As String = GroupsLocation
            If Not gbAutoTesting AndAlso MsgBox(TL("Copy the custom groups of %1 to %2? Groups of the same symbol there are replaced.", sLocation, sFolder), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("Backup Groups Location")) <> MsgBoxResult.Yes Then Return False
            goGroupsManager.Save()
            modOTError.Log("Groups: {0} copied from {1} to {2}", CopyGroupFiles(sLocation, sFolder), sLocation, sFolder)
            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Function

    ''' <summary>
    ''' Tools > Restore Groups Location: puts back the custom groups of a backup folder the user
    ''' picks.
    ''' </summary>
    Public Sub mnuEditRestoreGroupsLocationClick() Implements IVTMDIMain.mnuEditRestoreGroupsLocationClick
        Dim sFolder As String = PickGroupsFolder(TL("The folder of the custom groups' backup"))
        If sFolder.Length > 0 Then RestoreGroups(sFolder)
    End Sub

    ''' <summary>
    ''' After asking, replaces the custom groups with those of the backup in sFolder and reloads
    ''' them. A folder that holds no groups changes nothing. False when nothing was restored.
    ''' </summary>
    Public Function RestoreGroups(ByVal sFolder As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sLocation As String = GroupsLocation
            If Not Directory.Exists(sFolder) OrElse Directory.GetFiles(sFolder, GROUP_FILES).Length = 0 Then
                modOTError.Log("Groups: none in {0} to restore", sFolder)
                If Not gbAutoTesting Then MsgBox(TL("There are no custom groups in %1.", sFolder), MsgBoxStyle.Exclamation, TL("Restore Groups Location"))
                Return False
            End If
            If Not gbAutoTesting AndAlso MsgBox(TL("Replace the custom groups of %1 with those of %2?", sLocation, sFolder), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("Restore Groups Location")) <> MsgBoxResult.Yes Then Return False
            For Each sFile As String In Directory.GetFiles(sLocation, GROUP_FILES)
                File.Delete(sFile)
            Next sFile
            modOTError.Log("Groups: {0} restored from {1} to {2}", CopyGroupFiles(sFolder, sLocation), sFolder, sLocation)
            goGroupsManager.Refresh()
            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Function

    Public Sub mnuEditResetGroupsLocationClick() Implements IVTMDIMain.mnuEditResetGroupsLocationClick
        ResetGroupsLocation()
    End Sub

    ''' <summary>
    ''' Tools > Reset Groups Location: after asking, points the custom groups back at the default
    ''' folder, AppPath\Groups, and loads the groups there. False when the user says no or it fails.
    ''' </summary>
    Public Function ResetGroupsLocation() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sDefault As String = DefaultGroupsLocation
            If Not gbAutoTesting AndAlso MsgBox(TL("Keep the custom groups in the default folder %1 from now on?", sDefault), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("Reset Groups Location")) <> MsgBoxResult.Yes Then Return False
            goGlobals.goIni.SaveData(INI_SECTION_GROUPS, INI_ITEM_GROUPS_LOCATION, sDefault)
            goGroupsManager.Initialize(sDefault)
            goGroupsManager.Refresh()
            modOTError.Log("Groups: location reset to {0}", sDefault)
            Return True
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Function

    ''' <summary>
    ''' Edit > Server settings: the proxy server the program connects through, kept in the
    ''' settings table.
    ''' </summary>
    Public Sub mnuEditServerSettingsClick() Implements IVTMDIMain.mnuEditServerSettingsClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oSettings As New FenreTec.CProxySettings
            oSettings.Load(goGlobals.goIni, INI_SECTION_SERVER)
            oSettings.EditSettings(goGlobals.goIni, INI_SECTION_SERVER)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
