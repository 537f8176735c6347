Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's profiles: the profile open (goProfile) and its world (goWorld), the list of the
''' profiles in the Profiles folder (CGlobals.gcolProfiles), the profile used last, opened at
''' start; File > New / Open / Save As / Delete of a profile; Test > Profiles and Test > File menus.
''' </summary>
Partial Public Class CCoreLib

    Private Const PROFILES_FOLDER As String = "Profiles"
    Private Const INI_SECTION_PROFILES As String = "Profiles"
    Private Const INI_ITEM_LAST_PROFILE As String = "Last Profile"
    ''' <summary>
    ''' The daily bars each symbol of a profile made here loads.
    ''' </summary>
    Private Const PROFILE_BARS As Integer = 300
    Private Const TEST_PROFILE As String = "Test Profiles"
    Private Const TEST_FILE_PROFILE As String = "Test File Menus"
    Private Const TEST_FILE_PROFILE_COPY As String = "Test File Menus Copy"

    ''' <summary>
    ''' At start: lists the profiles and opens the one used last; when it is gone, the standard
    ''' profile, made first from the data store's symbols when missing.
    ''' </summary>
    Private Sub InitializeProfiles()
        Dim sNativeInfo As String = String.Empty
        Try
            CProfile.Folder = Path.Combine(msAppPath, PROFILES_FOLDER)
            LoadProfileList()
            Dim sProfile As String = goGlobals.goIni.LoadData(INI_SECTION_PROFILES, INI_ITEM_LAST_PROFILE, PROFILE_STANDARD)
            If Not goGlobals.gcolProfiles.ContainsKey(sProfile) Then sProfile = PROFILE_STANDARD
            If Not goGlobals.gcolProfiles.ContainsKey(sProfile) Then
                Call New CTesting().CreateStandardProfile(sProfile, False, String.Empty, PROFILE_BARS)
                LoadProfileList()
            End If
            OpenProfile(sProfile)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the profile files of the Profiles folder in gcolProfiles (name to path) and in the
    ''' main window.
    ''' </summary>
    Private Sub LoadProfileList()
        goGlobals.gcolProfiles = New SortedList(StringComparer.OrdinalIgnoreCase)
        If Directory.Exists(CProfile.Folder) Then
            For Each sFile As String In Directory.GetFiles(CProfile.Folder, "*" & CProfile.EXTENSION)
                goGlobals.gcolProfiles(Path.GetFileNameWithoutExtension(sFile)) = sFile
            Next sFile
        End If
        If Not moMainUI Is Nothing Then moMainUI.InitializeProfileList()
    End Sub

    ''' <summary>
    ''' The main window's caption names the profile open.
    ''' </summary>
    Private Sub ShowProfile()
        If moMainUI Is Nothing OrElse goProfile Is Nothing Then Exit Sub
        moMainUI.SetProfileCaption(goProfile.Name, CProfile.PathOf(goProfile.Name), True)
        moMainUI.UpdateRecentFileList(CProfile.PathOf(goProfile.Name))
    End Sub

    ''' <summary>
    ''' The name of the profile open; empty with none.
    ''' </summary>
    Private Function OpenProfileName() As String
        Return If(goProfile Is Nothing, String.Empty, CStr(goProfile.Name))
    End Function

    ''' <summary>
    ''' Logs why a file command on a profile does nothing and tells the user, unless the program
    ''' runs its own tests.
    ''' </summary>
    Private Sub ProfileMessage(ByVal sMessage As String)
        modOTError.Log("Profiles: {0}", sMessage)
        If Not gbAutoTesting Then MsgBox(sMessage, MsgBoxStyle.Exclamation, TL("Profiles"))
    End Sub

    ''' <summary>
    ''' Opens the profile sProfile in place of the one open: its database and settings, and the
    ''' world of its symbols, whose data loads and is analysed (the analysis server is switched
    ''' on); the program's mode is the profile's (end of day, else real time). It is the profile
    ''' used last from now on.
    ''' </summary>
    Private Function OpenProfile(ByVal sProfile As String) As Boolean
        If Not goGlobals.gcolProfiles.ContainsKey(sProfile) Then
            ProfileMessage(TL("There is no profile %1.", sProfile))
            Return False
        End If
        CloseProfile()

        Dim oProfile As CProfile = CProfile.Open(CProfile.PathOf(sProfile))
        goProfile = oProfile
        goGlobals.gdbProfile = oProfile.Database
        goGlobals.Mode = If(oProfile.ProfileMode = enuProfileMode.enuEOD, enuMode.EOD_PROFILE_MODE, enuMode.REAL_MODE)
        VTProcess70.goProfileIni = oProfile.Ini
        VTProcess70.goAnalyzeServer.Analyze = True
        VTProcess70.goAnalyzeServer.AnalyzeSignals = True
        Dim oWorld As New CWorld(oProfile)
        goWorld = oWorld
        oWorld.Load()

        goGlobals.goIni.SaveData(INI_SECTION_PROFILES, INI_ITEM_LAST_PROFILE, oProfile.Name)
        ShowProfile()
        Return True
    End Function

    ''' <summary>
    ''' Frees the world of the profile open and closes the profile; the world left has no symbols.
    ''' </summary>
    Private Sub CloseProfile()
        If goProfile Is Nothing Then Exit Sub
        CType(goWorld, CWorld).Free()
        goWorld = New CWorld(String.Empty, goWorld.ProfileMode)
        VTProcess70.goProfileIni = Nothing
        goGlobals.gdbProfile = Nothing
        CType(goProfile, CProfile).Close()
        goProfile = Nothing
    End Sub

    ''' <summary>
    ''' Deletes the file of a profile that is not open.
    ''' </summary>
    Private Function DeleteProfile(ByVal sProfile As String) As Boolean
        If String.Equals(sProfile, OpenProfileName(), StringComparison.OrdinalIgnoreCase) Then
            ProfileMessage(TL("The profile %1 is open and cannot be deleted.", sProfile))
            Return False
        End If
        If Not goGlobals.gcolProfiles.ContainsKey(sProfile) Then
            ProfileMessage(TL("There is no profile %1.", sProfile))
            Return False
        End If
        File.Delete(CProfile.PathOf(sProfile))
        LoadProfileList()
        Return True
    End Function

#Region " File menu "

    ''' <summary>
    ''' File > New: makes the profile sProfile of the data store's symbols, as the standard
    ''' profile, and opens it.
    ''' </summary>
    Public Sub mnuFileNewClick(ByVal sProfile As String) Implements IVTMDIMain.mnuFileNewClick
        Dim sNativeInfo As String = String.Empty
        Try
            If goGlobals.gcolProfiles.ContainsKey(sProfile) Then
                ProfileMessage(TL("A profile %1 exists already.", sProfile))
                Exit Sub
            End If
            Call New CTesting().CreateStandardProfile(sProfile, False, String.Empty, PROFILE_BARS)
            LoadProfileList()
            OpenProfile(sProfile)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' File > Open: opens the profile sProfile.
    ''' </summary>
    Public Sub mnuFileOpenClick(ByVal sProfile As String) Implements IVTMDIMain.mnuFileOpenClick
        Dim sNativeInfo As String = String.Empty
        Try
            OpenProfile(sProfile)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' A profile of the main window's profile list: opened as File > Open does.
    ''' </summary>
    Public Sub mnuFileOpenProfileClick(ByVal sProfileName As String) Implements IVTMDIMain.mnuFileOpenProfileClick
        mnuFileOpenClick(sProfileName)
    End Sub

    ''' <summary>
    ''' File > Save As: copies the profile open to the new profile sProfile, which is opened in its
    ''' place.
    ''' </summary>
    Public Sub mnuFileSaveAsClick(ByVal sProfile As String) Implements IVTMDIMain.mnuFileSaveAsClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sOpen As String = OpenProfileName()
            If sOpen.Length = 0 Then
                ProfileMessage(TL("No profile is open."))
                Exit Sub
            End If
            If goGlobals.gcolProfiles.ContainsKey(sProfile) Then
                ProfileMessage(TL("A profile %1 exists already.", sProfile))
                Exit Sub
            End If
            ' The profile is closed first, so that its file holds all that was written to it.
            CloseProfile()
            File.Copy(CProfile.PathOf(sOpen), CProfile.PathOf(sProfile))
            LoadProfileList()
            OpenProfile(sProfile)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' File > Delete: deletes the profile sProfile, unless it is open.
    ''' </summary>
    Public Sub mnuFileDeleteClick(ByVal sProfile As String) Implements IVTMDIMain.mnuFileDeleteClick
        Dim sNativeInfo As String = String.Empty
        Try
            DeleteProfile(sProfile)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

#End Region

#Region " Tests "

    ''' <summary>
    ''' What the world of the profile open holds: its symbols, groups and timeframes, and the
    ''' bars loaded of the test symbol.
    ''' </summary>
    Private Function DescribeWorld() As String
        Dim oWorld As CWorld = CType(goWorld, CWorld)
        Dim colGroups As New Generic.List(Of String)
        Dim colTimeframes As New Generic.List(Of String)
        Dim nPeriodicity As enuPeriodicity, nCompression As Short
        Dim sTestBars As String = String.Empty

        For j As Integer = 0 To oWorld.NumSymbols - 1
            Dim oData As VTProcess70.CRTData = oWorld.SymbolData(j)
            If Not colGroups.Contains(oData.Group) Then colGroups.Add(oData.Group)
            If oData.Symbol = TEST_SYMBOL Then sTestBars = TL(", %1: %2 daily bars loaded", TEST_SYMBOL, oData.DP(enuPeriodicity.enuPeriodDaily, 1).NumRec)
        Next j
        For j As Integer = 0 To oWorld.NumPCS - 1
            oWorld.PCByIndex(j, nPeriodicity, nCompression, False, False)
            colTimeframes.Add(CPeriod.GetDescription(nPeriodicity, nCompression, CPeriod.enuCPeriodDescription.enuRegular))
        Next j
        Return TL("%1 open, %2 symbols, groups %3, timeframes %4", oWorld.Name, oWorld.NumSymbols, String.Join(", ", colGroups), String.Join(", ", colTimeframes)) & sTestBars
    End Function

    ''' <summary>
    ''' Whether the profile's file is there and listed.
    ''' </summary>
    Private Function DescribeProfileFile(ByVal sProfile As String) As String
        Return TL("%1: file %2, listed %3", sProfile, If(File.Exists(CProfile.PathOf(sProfile)), TL("present"), TL("absent")), goGlobals.gcolProfiles.ContainsKey(sProfile))
    End Function

    ''' <summary>
    ''' Test > Profiles: makes the test profile from the data store (the test symbol's daily bars
    ''' written to it first), opens it, opens the profile open before again and deletes the test
    ''' profile; reports what each step found.
    ''' </summary>
    Public Sub mnuTestProfilesClick() Implements IVTMDIMain.mnuTestProfilesClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sOpen As String = OpenProfileName()
            Dim sResult As String

            WriteTestData(enuPeriodicity.enuPeriodDaily, 1)
            If goGlobals.gcolProfiles.ContainsKey(TEST_PROFILE) Then DeleteProfile(TEST_PROFILE)
            Call New CTesting().CreateStandardProfile(TEST_PROFILE, False, String.Empty, PROFILE_BARS)
            LoadProfileList()
            sResult = TL("Created %1", DescribeProfileFile(TEST_PROFILE))
            OpenProfile(TEST_PROFILE)
            sResult &= vbCrLf & TL("Opened %1", DescribeWorld())
            If sOpen.Length > 0 Then OpenProfile(sOpen) Else CloseProfile()
            DeleteProfile(TEST_PROFILE)
            sResult &= vbCrLf & TL("Deleted %1; %2 open", DescribeProfileFile(TEST_PROFILE), OpenProfileName())

            ReportTest(TL("Profiles"), sResult)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Test > File menus: File > New of a test profile, File > Open of it after the profile open
    ''' before, File > Save As of it, File > Delete of the copy while it is open, then of both test
    ''' profiles once the profile open before is open again; reports what each step found.
    ''' </summary>
    Public Sub mnuTestFileMenusClick() Implements IVTMDIMain.mnuTestFileMenusClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sOpen As String = OpenProfileName()
            Dim sResult As String

            WriteTestData(enuPeriodicity.enuPeriodDaily, 1)
            For Each sProfile As String In New String() {TEST_FILE_PROFILE, TEST_FILE_PROFILE_COPY}
                If goGlobals.gcolProfiles.ContainsKey(sProfile) Then DeleteProfile(sProfile)
            Next sProfile

            mnuFileNewClick(TEST_FILE_PROFILE)
            sResult = TL("New: %1", DescribeWorld())
            mnuFileOpenClick(sOpen)
            mnuFileOpenClick(TEST_FILE_PROFILE)
            sResult &= vbCrLf & TL("Open: %1", DescribeWorld())
            mnuFileSaveAsClick(TEST_FILE_PROFILE_COPY)
            sResult &= vbCrLf & TL("Save As: %1; %2", DescribeWorld(), DescribeProfileFile(TEST_FILE_PROFILE))
            mnuFileDeleteClick(TEST_FILE_PROFILE_COPY)
            sResult &= vbCrLf & TL("Delete while open: %1", DescribeProfileFile(TEST_FILE_PROFILE_COPY))
            mnuFileOpenClick(sOpen)
            mnuFileDeleteClick(TEST_FILE_PROFILE)
            mnuFileDeleteClick(TEST_FILE_PROFILE_COPY)
            sResult &= vbCrLf & TL("Delete: %1; %2; %3 open", DescribeProfileFile(TEST_FILE_PROFILE), DescribeProfileFile(TEST_FILE_PROFILE_COPY), OpenProfileName())

            ReportTest(TL("File menus"), sResult)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

#End Region

End Class
