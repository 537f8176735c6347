Imports System.IO
Imports System.Windows.Forms
Imports FenreTec
Imports VTBase70
Imports VTUtility70
Imports Xunit

''' <summary>
''' Covers custom groups kept as files, backup and restore of the groups through the core, and proxy
''' settings edited in their dialog. Modal dialogs are answered by a timer armed beforehand.
''' </summary>
Public Class GroupsTests

    ''' <summary>
    ''' Answers the next dialog that has an OK button (cmdOK): aFill sets its controls, found by
    ''' name, then OK is pressed. A dialog that stays open after OK is cancelled, so the test fails
    ''' instead of waiting.
    ''' </summary>
    Friend Shared Sub AnswerDialog(ByVal aFill As Action(Of Form))
        ' The timer is armed before the call that opens the modal dialog. Its Tick runs on the
        ' window thread while the dialog pumps messages and polls every 100 ms.
        Dim oTimer As New Timer With {.Interval = 100}

        AddHandler oTimer.Tick,
            Sub()
                ' Takes the most recently opened form that has a cmdOK control.
                Dim oForm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Controls.ContainsKey("cmdOK"))
                ' The dialog is not created or not shown yet, so the next tick tries again.
                If oForm Is Nothing OrElse Not oForm.Visible Then Exit Sub
                ' Disposed before answering, so each call answers exactly one dialog, even when
                ' PerformClick lets more ticks run.
                oTimer.Dispose()
                aFill(oForm)
                CType(oForm.Controls("cmdOK"), Button).PerformClick()
                If oForm.DialogResult = DialogResult.None Then oForm.DialogResult = DialogResult.Cancel
            End Sub
        oTimer.Start()
    End Sub

    ''' <summary>
    ''' Fills the group dialog's symbol and name boxes.
    ''' </summary>
    Private Shared Sub AnswerGroupDialog(ByVal sSymbol As String, ByVal sName As String)
        AnswerDialog(Sub(oForm)
                         oForm.Controls("txtSymbol").Text = sSymbol
                         oForm.Controls("txtName").Text = sName
                     End Sub)
    End Sub

    <Fact>
    Public Sub CustomGroupsAreCreatedRenamedDuplicatedAndRemovedOnFiles()
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim oManager As New CCustomGroupManager
        Dim aoSymbols() As CNSSymbol = {New CNSSymbol With {.Symbol = "IBM", .Country = "US", .Exchange = "NYSE", .SymbolType = enuSymbolType.enuSymbolTypeStock}}

        modUtilityMain.gbAutoTesting = True
        ' The folder has a fresh GUID name, so the manager starts with no groups.
        oManager.Initialize(sFolder)
        AnswerGroupDialog("TECH", "Tech stocks")
        Assert.NotNull(oManager.CreateGroup(aoSymbols, 1))
        ' The dialog keeps a symbol that a group has already.
        AnswerGroupDialog("tech", "Other")
        ' "tech" differs from the existing "TECH" only in case and is still refused, so the check
        ' ignores case.
        Assert.Null(oManager.CreateGroup())

        oManager.RenameGroup("TECH", "Technology")
        ' Renaming changes only the name on the file's first line; the file keeps the name
        ' TECH.TXT, and each symbol follows as one comma-separated line.
        Assert.Equal({"Technology", "IBM,US,NYSE,1"}, File.ReadAllLines(Path.Combine(sFolder, "TECH.TXT")))
        AnswerGroupDialog("TECH2", "Technology 2")
        Assert.NotNull(oManager.DuplicateGroup("TECH"))
        ' Removing TECH deletes its file; the duplicate TECH2 keeps its own file.
        oManager.RemoveGroup("TECH")

        Assert.False(File.Exists(Path.Combine(sFolder, "TECH.TXT")))
        ' A new manager re-reads the folder, so the asserts below check what is on disk, not what
        ' is in memory.
        Dim oReloaded As New CCustomGroupManager
        Dim aoCopied() As CNSSymbol = Nothing
        oReloaded.Initialize(sFolder)
        Assert.Equal(1, oReloaded.Groups.Count)
        Assert.Equal("Technology 2", oReloaded.Groups("TECH2").Name)
        oReloaded.Groups("TECH2").GetSymbols(aoCopied)
        ' The duplicated group must keep the symbol's four keys.
        Assert.Equal({"IBM/US/NYSE/enuSymbolTypeStock"}, aoCopied.Select(Function(o) String.Join("/", o.Symbol, o.Country, o.Exchange, o.SymbolType)).ToArray())
    End Sub

    <Fact>
    Public Sub GroupsAreBackedUpRestoredAndResetThroughTheCore()
        ' sBackup receives the backup; nothing writes to sOther, so it holds no groups.
        Dim sBackup As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim sOther As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))

        Dim sLog As String = CoreTests.RunThroughCore(
            Sub(oCore)
                modNSDataMain.goGroupsManager.AddGroup("TECH", "Tech stocks")
                Assert.True(oCore.BackupGroups(sBackup))
                modNSDataMain.goGroupsManager.RemoveGroup("TECH")
                modNSDataMain.goGroupsManager.AddGroup("NEW", "New")

                ' A folder without groups restores nothing; a backup replaces the groups.
                Assert.False(oCore.RestoreGroups(sOther))
                Assert.True(modNSDataMain.goGroupsManager.GroupExists("NEW"))
                Assert.True(oCore.RestoreGroups(sBackup))
                Assert.True(modNSDataMain.goGroupsManager.GroupExists("TECH"))
                Assert.False(modNSDataMain.goGroupsManager.GroupExists("NEW"))

                ' With the manager pointed at the empty sOther and refreshed, TECH vanishes;
                ' ResetGroupsLocation must bring back the original folder and with it TECH.
                modNSDataMain.goGroupsManager.Initialize(sOther)
                modNSDataMain.goGroupsManager.Refresh()
                Assert.False(modNSDataMain.goGroupsManager.GroupExists("TECH"))
                Assert.True(oCore.ResetGroupsLocation())
                Assert.True(modNSDataMain.goGroupsManager.GroupExists("TECH"))
            End Sub)

        Assert.DoesNotContain("Error", sLog)
    End Sub

    <Fact>
    Public Sub ServerSettingsAreSavedAndReloaded()
        Dim oReloaded As New CProxySettings

        CoreTests.RunThroughCore(
            Sub(oCore)
                AnswerDialog(Sub(oForm)
                                 CType(oForm.Controls("chkEnabled"), CheckBox).Checked = True
                                 oForm.Controls("txtHost").Text = "proxy.example.com"
                                 CType(oForm.Controls("nudPort"), NumericUpDown).Value = 1080
                                 CType(oForm.Controls("cboType"), ComboBox).SelectedItem = "Socks 5"
                                 oForm.Controls("txtLogin").Text = "trader"
                                 oForm.Controls("txtPassword").Text = "secret"
                             End Sub)
                ' The menu opens the settings dialog, which the AnswerDialog armed just before
                ' fills and confirms.
                oCore.mnuEditServerSettingsClick()
                ' The second edit starts from the saved settings and changes the port only.
                AnswerDialog(Sub(oForm) CType(oForm.Controls("nudPort"), NumericUpDown).Value = 8080)
                oCore.mnuEditServerSettingsClick()
                ' A fresh CProxySettings loads the "Server" section, so the values asserted below
                ' come from storage.
                oReloaded.Load(goGlobals.goIni, "Server")
            End Sub)

        Assert.True(oReloaded.ProxyEnabled)
        Assert.Equal("proxy.example.com", oReloaded.ProxyHost)
        ' 8080 comes from the second edit; the other fields must survive from the first.
        Assert.Equal(8080, oReloaded.ProxyPort)
        Assert.Equal(CProxySettings.enuProxyType.Socks5, oReloaded.ProxyType)
        Assert.Equal("trader", oReloaded.ProxyLogin)
        Assert.Equal("secret", oReloaded.ProxyPassword)
    End Sub

End Class
