Imports VTBase70
Imports VTBrokerageUtility70
Imports VTCore70
Imports VTTradePlanEngine70
Imports VTUtility70
Imports Xunit

Public Class TradePlanSetupTests

    ''' <summary>
    ''' The setup window hands a plan to its owner only once the owner finds it valid: a refused
    ''' plan keeps the window open; the accepted one leaves with the account and quantity entered,
    ''' and the window closes, telling the owner the session is over.
    ''' </summary>
    <Fact>
    Public Sub SetupSubmitsOnlyAPlanTheOwnerFindsValid()
        Dim oSupport As IOrderSupport = COrderUtils.GetBaseOrderSupport()
        Dim oSetup As New frmTradePlanSetup
        Dim oPlan As ITradePlan = New CTradePlan
        Dim oSubmitted As ITradePlan = Nothing
        Dim nValidations As Integer, nSubmits As Integer, nClosed As Integer

        modUtilityMain.gbAutoTesting = True
        oSupport.AddAccountSupport("Paper", 0, 100000, 100000, 100000, 0)
        oPlan.TradePlanBase = "Breakout"
        oPlan.LongSide = True
        AddHandler oSetup.OnValidateTradePlan, Sub(oTP As ITradePlan, oOS As IOrderSupport, bStop As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String)
                                                   nValidations += 1
                                                   If nValidations = 1 Then nError = ITradePlan.enuValidationError.enuNoStepsError : sError = "No steps."
                                               End Sub
        AddHandler oSetup.OnSubmitPlan, Sub()
                                            nSubmits += 1
                                            oSetup.GetValues(oSubmitted, Nothing)
                                        End Sub
        AddHandler oSetup.OnSessionClosed, Sub() nClosed += 1

        oSetup.Initialize(New List(Of String) From {"Breakout"}, oSupport, New CCoreLib, "Paper Broker", Nothing, oPlan, Nothing, Nothing,
                          DataPackageTests.DailyDP(), 300, 0, False, False, "Standard")
        oSetup.Show()

        oSetup.cmdSubmit.PerformClick()
        Assert.Equal(0, nSubmits)
        Assert.True(oSetup.Visible)

        oSetup.cmdSubmit.PerformClick()
        Assert.Equal(1, nSubmits)
        Assert.Equal("Paper", oSubmitted.AccountName)
        Assert.Equal(300.0F, oSubmitted.InitialQuantity)
        Assert.Equal(1, nClosed)
        Assert.False(oSetup.Visible)
    End Sub

End Class
