Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's Help menu: the help documents in the Help folder of the program's folder, the
''' manuals listed at start from its Manuals folder, the web pages, What's New, Registration and the
''' About window. Documents and web pages open the way the desktop opens them
''' (CUtility.ShellExecute); the latest release and the registration codes are asked of the web
''' service (VTWeb70.COTWeb).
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
    ''' <summary>
    ''' The user's login as the brokerage services read it (CDBUtils.GetNSLogin).
    ''' </summary>
    Private Const INI_SECTION_REGISTRATION As String = "Registration"
    ''' <summary>
    ''' Item RemindAfter: the day from which a release found by What's New is to be offered again.
    ''' </summary>
    Private Const INI_SECTION_UPDATE_RELEASE As String = "UpdateRelease"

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
    ''' Help > What's New: a release newer than this program is offered for update, and the day the
    ''' user wants it offered again is kept in the settings; else the program is up to date.
    ''' </summary>
    Public Sub mnuWhatsNewClick() Implements IVTMDIMain.mnuWhatsNewClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sRelease As String = String.Empty
            Dim bPreRelease As Boolean
            Dim nNumDays As Integer
            If Not NewerRelease(sRelease, bPreRelease) Then
                HelpMessage(TL("VisualTrader %1 is up to date.", ProgramVersion), MsgBoxStyle.Information)
                Exit Sub
            End If
            Using frm As New frmUpdateRelease
                If frm.UpdateRelease(sRelease, bPreRelease, nNumDays) Then
                    HelpMessage(TL("No updater is installed: get %1 from the VisualTrader home page.", sRelease))
                    Exit Sub
                End If
            End Using
            goGlobals.goIni.SaveData(INI_SECTION_UPDATE_RELEASE, "RemindAfter", Today.AddDays(nNumDays))
            modOTError.Log("Help: release {0} to be offered again in {1} days", sRelease, nNumDays)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the web service for the latest release (a version such as 7.0.2.30) and tells whether
    ''' it is newer than this program, build included.
    ''' </summary>
    Friend Function NewerRelease(ByRef sRelease As String, ByRef bPreRelease As Boolean) As Boolean
        Dim oLatest As Version = Nothing
        Using oWeb As New VTWeb70.COTWeb
            If Not oWeb.GetLatestRelease(sRelease, bPreRelease) Then Return False
        End Using
        Return Version.TryParse(sRelease, oLatest) AndAlso oLatest > ProgramVersion
    End Function

    ''' <summary>
    ''' This program's version and build as CGlobals gives them.
    ''' </summary>
    Private ReadOnly Property ProgramVersion() As Version
        Get
            Return New Version(goGlobals.DISPLAY_VER & "." & goGlobals.PRODUCT_VERSION_RELEASE & "." & goGlobals.BUILD_NUMBER)
        End Get
    End Property

    ''' <summary>
    ''' Help > Registration: the user's login and the registration codes to check.
    ''' </summary>
    Public Sub mnuHelpRegistrationClick() Implements IVTMDIMain.mnuHelpRegistrationClick
        Dim sNativeInfo As String = String.Empty
        Try
            Using frm As New frmRegistration(goGlobals.goIni.LoadData(INI_SECTION_REGISTRATION, "UserID", String.Empty), goGlobals.goIni.LoadData(INI_SECTION_REGISTRATION, "Password", String.Empty), New CSecurity().AuthorizedRT)
                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then Register(frm.UserID, frm.Password, frm.RegCodes)
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Sub IOTProcessCallback_ShowRegistration() Implements IOTProcessCallback.ShowRegistration
        mnuHelpRegistrationClick()
    End Sub

    Private Sub IOTProcessCallback_ImportPriorSettings(ByVal bOnStartup As Boolean) Implements IOTProcessCallback.ImportPriorSettings
        mnuToolsImportPriorSettingsClick()
    End Sub

    ''' <summary>
    ''' Keeps the user's login and has the web service check the registration codes; reports the
    ''' answer and the registration state the licence check (CSecurity) then gives, and returns
    ''' that state.
    ''' </summary>
    Friend Function Register(ByVal sUserID As String, ByVal sPassword As String, ByVal asRegCodes() As String) As Boolean
        Dim abValid() As Boolean = Nothing
        Dim bValid As Boolean

        goGlobals.goIni.SaveData(INI_SECTION_REGISTRATION, "UserID", sUserID)
        goGlobals.goIni.SaveData(INI_SECTION_REGISTRATION, "Password", sPassword)
        Using oWeb As New VTWeb70.COTWeb
            bValid = oWeb.CheckRegCodes(sUserID, sPassword, asRegCodes, abValid)
        End Using
        Dim bRegistered As Boolean = New CSecurity().AuthorizedRT
        HelpMessage(If(bValid, TL("The registration codes were accepted."), TL("The registration codes were refused.")) & " " & If(bRegistered, TL("VisualTrader is registered."), TL("VisualTrader is not registered.")))
        Return bRegistered
    End Function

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
    ''' Logs what a Help item reports and tells the user (nStyle: the message box's icon), unless
    ''' the program runs its own tests.
    ''' </summary>
    Private Sub HelpMessage(ByVal sMessage As String, Optional ByVal nStyle As MsgBoxStyle = MsgBoxStyle.Exclamation)
        modOTError.Log("Help: {0}", sMessage)
        If Not gbAutoTesting Then MsgBox(sMessage, nStyle, TL("Help"))
    End Sub

End Class
