Imports VTBase70.modLocalize

''' <summary>
''' The profit curves of the option finder's selected position in a window of their own, opened by
''' a double-click on the finder's small curves.
''' </summary>
Friend Class frmProfitCurves
    Inherits VTBase70.frmBase

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Profit Curves")
    End Sub

    ''' <summary>
    ''' Takes what ctlProfitCurves.Initialize takes; the curves are not edited here.
    ''' </summary>
    Friend Sub Initialize(ByVal oDP As VTBase70.COTDPBase, ByVal nCurrentRec As Integer, ByVal aoPositions() As VTBase70.CPositionInfo, ByVal fCommissionsPerContract As Single, ByVal fIVMultiplier As Single, ByVal fLossLevel As Single, ByVal fProfitLevel As Single)
        Me.ctlProfitCurves.Initialize(oDP, nCurrentRec, aoPositions, False, fCommissionsPerContract, fIVMultiplier, fLossLevel, fProfitLevel)
    End Sub

End Class
