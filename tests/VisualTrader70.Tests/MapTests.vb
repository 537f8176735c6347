Imports System.IO
Imports System.Windows.Forms
Imports VTCore70
Imports VTUtility70
Imports Xunit

Public Class MapTests

    <Fact>
    Public Sub MapPropertiesSavedOnOKAreShownAtTheNextStart()
        ' Each run gets its own empty application folder, so the preferences the first start saves
        ' and the log checked at the end belong to this test alone.
        Dim sAppPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim asShown() As String = Nothing

        Directory.CreateDirectory(sAppPath)
        modUtilityMain.gbAutoTesting = True
        Dim oCore As New CCoreLib
        oCore.PreInit(sAppPath, String.Empty)
        ' The handler is registered before the menu click that shows the dialog; it sets two
        ' scroll bars and the blink seconds and leaves hscRoofColorMultiplier as the dialog had
        ' it.
        GroupsTests.AnswerDialog(Sub(oForm)
                                     CType(oForm.Controls.Find("hscGroupOpaqueness", True)(0), HScrollBar).Value = 50
                                     CType(oForm.Controls.Find("hscBodyColorMultiplier", True)(0), HScrollBar).Value = 700
                                     oForm.Controls.Find("txtNumBlinkSeconds", True)(0).Text = "30"
                                 End Sub)
        oCore.mnuEditMapOptionsClick()

        ' The next start loads the saved preferences, and the dialog shows them.
        oCore = New CCoreLib
        oCore.PreInit(sAppPath, String.Empty)
        ' The three scroll bars are read in this order and then the text box, so asShown lines up
        ' with the expected array.
        GroupsTests.AnswerDialog(Sub(oForm) asShown = {"hscGroupOpaqueness", "hscBodyColorMultiplier", "hscRoofColorMultiplier"}.Select(Function(s) CType(oForm.Controls.Find(s, True)(0), HScrollBar).Value.ToString).Concat({oForm.Controls.Find("txtNumBlinkSeconds", True)(0).Text}).ToArray)
        oCore.mnuEditMapOptionsClick()

        ' "500" is the roof multiplier, which neither start changed.
        Assert.Equal({"50", "700", "500", "30"}, asShown)
        Dim sLog As String = Path.Combine(sAppPath, "VisualTrader.log")
        ' A missing log counts as empty, so it passes.
        Assert.DoesNotContain("Error", If(File.Exists(sLog), File.ReadAllText(sLog), String.Empty))
    End Sub

End Class
