Imports System.IO
Imports System.Windows.Forms
Imports VisualTrader70
Imports VTCore70
Imports Xunit

''' <summary>
''' Each test runs the real program twice in one new temporary folder, so that the second run reads
''' what the first one saved there on exit.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Starts the program as Main does, with the real core and main window, and runs aOnShown in
    ''' the window's message loop.
    ''' </summary>
    Private Shared Sub RunProgram(ByVal sAppPath As String, ByVal aOnShown As Action(Of Form))
        Dim oCore As New CCoreLib
        Dim oMain As New mdiMain

        ' This is a Windows Forms timer, so its Tick runs on the window's message loop; 60000 ms
        ' gives each run a minute before Application.Exit ends it.
        Dim oGiveUp As New Timer With {.Interval = 60000}

        oCore.PreInit(sAppPath, String.Empty)
        ' Ends the run should the window not close by itself, so that the test fails, not hangs.
        AddHandler oGiveUp.Tick, Sub() Application.Exit()
        ' The give-up timer starts only once the window is shown. BeginInvoke posts aOnShown to
        ' the message loop, so it runs after the Shown handlers return.
        AddHandler oMain.Shown, Sub()
                                    oGiveUp.Start()
                                    oMain.BeginInvoke(aOnShown, oMain)
                                End Sub
        ' LaunchVT returns when the message loop ends, which is normally after aOnShown clicks
        ' File > Exit.
        Assert.True(oCore.LaunchVT(oMain))
        oGiveUp.Dispose()
    End Sub

    ''' <summary>
    ''' Searches depth first through every drop-down and returns the first item with the name. It
    ''' returns Nothing if no item has it, and the CType throws if the match is not a
    ''' ToolStripMenuItem.
    ''' </summary>
    Private Shared Function FindItem(ByVal colItems As ToolStripItemCollection, ByVal sName As String) As ToolStripMenuItem
        For Each oItem As ToolStripItem In colItems
            If oItem.Name = sName Then Return CType(oItem, ToolStripMenuItem)
            If TypeOf oItem Is ToolStripMenuItem Then
                Dim oFound As ToolStripMenuItem = FindItem(CType(oItem, ToolStripMenuItem).DropDownItems, sName)
                If Not oFound Is Nothing Then Return oFound
            End If
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub MainWindowShowsItsMenusAndFileExitKeepsItsPosition()
        Dim sAppPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim asMenus As New List(Of String)
        Dim oRestored As Point

        Directory.CreateDirectory(sAppPath)
        RunProgram(sAppPath,
            Sub(oForm)
                For Each oItem As ToolStripItem In oForm.MainMenuStrip.Items
                    asMenus.Add(oItem.Name)
                Next
                ' The window is moved before exit so that the second run can check that the
                ' position was saved and restored.
                oForm.Location = New Point(123, 87)
                FindItem(oForm.MainMenuStrip.Items, "mnuFileExit").PerformClick()
            End Sub)

        ' Only items whose names start with "mnu" are compared, so other strip items are ignored;
        ' their order must match too.
        Assert.Equal(New String() {"mnuFile", "mnuEdit", "mnuView", "mnuTools", "mnuTest", "mnuHelp"}, asMenus.Where(Function(s) s.StartsWith("mnu")).ToArray())
        Assert.True(File.Exists(Path.Combine(sAppPath, "VisualTrader.otd")))

        ' The same folder is used, so the window starts at the position saved by the first exit.
        RunProgram(sAppPath,
            Sub(oForm)
                oRestored = oForm.Location
                FindItem(oForm.MainMenuStrip.Items, "mnuFileExit").PerformClick()
            End Sub)

        Assert.Equal(New Point(123, 87), oRestored)
    End Sub

End Class
