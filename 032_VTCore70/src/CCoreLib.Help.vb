Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's Help menu: the help documents in the Help folder of the program's folder, the
''' manuals listed at start from its Manuals folder, the web pages, and the About window. Documents
''' and web pages open the way the desktop opens them (CUtility.ShellExecute).
''' </summary>
Partial Public Class CCoreLib

    Private Const HELP_FOLDER As String = "Help"
    Private Const HELP_CONTENTS_FILE As String = "Contents.htm"
    Private Const HELP_TUTORIALS_FILE As String = "Tutorials.htm"
    Private Const HELP_INDICATORS_SYSTEMS_FILE As String = "IndicatorsSystems.htm"
    ''' <summary>
    ''' The web pages' addresses are settings: INI items of this section, named after the menu
    ''' items. The program holds no address of its own.
    ''' </summary>
    Private Const INI_SECTION_WEB As String = "Web"

    Public Sub mnuHelpManualClick(ByVal sPath As String) Implements IVTMDIMain.mnuHelpManualClick
        OpenHelpDocument(sPath)
    End Sub

    Public Sub mnuHelpContentsClick() Implements IVTMDIMain.mnuHelpContentsClick
        OpenHelpDocument(Path.Combine(msAppPath, HELP_FOLDER, HELP_CONTENTS_FILE))
    End Sub

    Public Sub mnuHelpIndicatorsSystemsClick() Implements IVTMDIMain.mnuHelpIndicatorsSystemsClick
        OpenHelpDocument(Path.Combine(msAppPath, HELP_FOLDER, HELP_INDICATORS_SYSTEMS_FILE))
    End Sub

    Public Sub mnuHelpTutorialsClick() Implements IVTMDIMain.mnuHelpTutorialsClick
        OpenHelpDocument(Path.Combine(msAppPath, HELP_FOLDER, HELP_TUTORIALS_FILE))
    End Sub

    Public Sub mnuHelpVisualTraderHomeClick() Implements IVTMDIMain.mnuHelpVisualTraderHomeClick
        OpenWebPage("VisualTraderHome")
    End Sub

    Public Sub mnuHelpTechnicalSupportClick() Implements IVTMDIMain.mnuHelpTechnicalSupportClick
        OpenWebPage("TechnicalSupport")
    End Sub

    Public Sub mnuHelpForumClick() Implements IVTMDIMain.mnuHelpForumClick
        OpenWebPage("Forum")
    End Sub

    Public Sub mnuHelpDalrizaClubClick() Implements IVTMDIMain.mnuHelpDalrizaClubClick
        OpenWebPage("DalrizaClub")
    End Sub

    ''' <summary>
    ''' Shows the program's name, version and build and whether it is registered.
    ''' </summary>
    Public Sub mnuHelpAboutClick() Implements IVTMDIMain.mnuHelpAboutClick
        Dim sNativeInfo As String = String.Empty
        Try
            Using oAbout As New frmAbout
                oAbout.ShowForm()
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the document sFile; a missing one is logged and reported to the user, unless the
    ''' program runs its own tests.
    ''' </summary>
    Private Sub OpenHelpDocument(ByVal sFile As String)
        Dim sNativeInfo As String = String.Empty
        Try
            If Not File.Exists(sFile) Then
                HelpMessage(TL("The file %1 is missing.", sFile))
                Exit Sub
            End If
            CUtility.ShellExecute(0, Nothing, sFile, Nothing, Nothing, 1)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens in the browser the address set for the web page sItem; with none set, says so.
    ''' </summary>
    Private Sub OpenWebPage(ByVal sItem As String)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sAddress As String = goGlobals.goIni.LoadData(INI_SECTION_WEB, sItem, String.Empty)
            If Len(sAddress) = 0 Then
                HelpMessage(TL("No address is set for %1 (settings, section %2).", sItem, INI_SECTION_WEB))
                Exit Sub
            End If
            CUtility.ShellExecute(0, Nothing, sAddress, Nothing, Nothing, 1)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Logs why a Help item opens nothing and tells the user, unless the program runs its own
    ''' tests.
    ''' </summary>
    Private Sub HelpMessage(ByVal sMessage As String)
        modOTError.Log("Help: {0}", sMessage)
        If Not gbAutoTesting Then MsgBox(sMessage, MsgBoxStyle.Exclamation, TL("Help"))
    End Sub

End Class
