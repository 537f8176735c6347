' Hosts the run window for the genetic algorithm rule search and draws its progress on a curve
' plot. Run locks the settings frames, loads the long and then the short samples from the
' algorithm's "_Data" table, and passes each set through RescaleDataSet and RunGA. RunGA iterates
' evolution and fitness ranking and saves each iteration's info row. PlotCurve redraws the plot,
' and during the short pass it reuses the long history kept in form fields. The Stop and Reset
' buttons and the Closing handler share two flags, mbStop and mbQuit, which RunGA checks at the
' end of each iteration.
Imports VTUtility70
Imports VTBase70.modOTError
Imports VTBase70.modLocalize
Imports VTBase70.modMain

Public Class frmGARun
    Inherits VTBase70.frmBase

    ''' <summary>
    ''' Created in InitializeNSComponents; ShowResults and PlotCurve feed it both the rule-count
    ''' series and the average-fitness series.
    ''' </summary>
    Private ctlCurvePlot1 As VTUtility70.ctlCurvePlot

    Dim moGeneticAlg As CGeneticAlgorithm ' Link to the genetic algorithm. It is more convinient to get all the information from there

    ''' <summary>
    ''' Set to True by Reset, by Closing and by Run just before it closes the form. When RunGA
    ''' finishes while it is set, RunGA deletes the grid, rules and info tables for both directions.
    ''' </summary>
    Dim mbQuit As Boolean
    ''' <summary>
    ''' Set by Stop, Reset and Closing. It ends RunGA's loop after the current iteration, and it
    ''' skips the short pass in Run unless Run has cleared it after the long pass.
    ''' </summary>
    Dim mbStop As Boolean

    ''' <summary>
    ''' Iteration count of the latest long pass, written each long iteration. The short pass uses it
    ''' as the length of the long curve.
    ''' </summary>
    Dim mnLongIterations As Integer
    ''' <summary>
    ''' Long-pass history indexed by iteration from 1; index 0 is not filled by RunGA. Kept so that
    ''' the short pass can still draw the long curve beside its own.
    ''' </summary>
    Dim mafAvgFittestLong() As Single
    Dim manNumRulesLong() As Integer

    ''' <summary>
    ''' Creates the plot control and sizes it from the lblctlCurvePlot1 label.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        ctlCurvePlot1 = New VTUtility70.ctlCurvePlot
        ctlCurvePlot1.SetControlSize(lblctlCurvePlot1)
    End Sub
    ''' <summary>
    ''' Localizes each fixed caption through TL; the other captions keep their designer text.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraGenRules.Text = TL("Generate Rules for")
        optLongs.Text = TL("Long")
        optShorts.Text = TL("Short")
        optBoth.Text = TL("Both")
        fraConstraints.Text = TL("Minimum Requirements")
        chkProfit.Text = TL("Profit per Trade")
        chkHitRate.Text = TL("Hit Rate")
        chkAPR.Text = TL("APR")
        chkHits.Text = TL("Hits")
        fraDataPeriod.Text = TL("Data Collection Period")
        optBackTest.Text = TL("Use backtest period")
        lblBarsPriorTo.Text = TL("bars prior to")
        fraGASettings.Text = TL("Genetic Algorithm Settings")
        chkAutomatic.Text = TL("Automatic")
        lblNumRules.Text = TL("Number of Rules:")
        lblPopSize.Text = TL("Population Size:")
        fraConvergence.Text = TL("Convergence Settings")
        lblStop.Text = TL("Stop")
        chkDontCare.Text = TL("Allow Don't Care Genes")
        lblDuscretization.Text = TL("Discretization intervals:")
        lblMutation.Text = TL("Mutation Rate:")
        optManual.Text = TL("Manually")
        optMaxIter.Text = TL("After")
        lblIter.Text = TL("iterations")
        lblReinitialize.Text = TL("Reinitialize population every")
        lblIterations2.Text = TL("iterations")
        cmdStopGA.Text = TL("Stop")
        cmdReset.Text = TL("Reset")
    End Sub


    ''' <summary>
    ''' Asks before discarding. On Yes it raises both flags, so the running pass ends after its
    ''' current iteration, its tables are deleted, and no short pass starts.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Dim sASCIIExceptionInfo As String = String.Empty

        Try

            Dim sPrompt As String = TL("Do you want to stop training and discard the current rules?")
            Dim eResult As MsgBoxResult = MsgBox(sPrompt, MsgBoxStyle.YesNo, TL("Reset"))
            If eResult = MsgBoxResult.Yes Then
                ' Set status values
                sbMainStatus.Panels.Item(0).Text = TL("Wait please...")
                sbMainStatus.Panels.Item(1).Text = TL("")
                mbQuit = True
                mbStop = True
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sASCIIExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sASCIIExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Raises only mbStop, so the current pass ends after its iteration and keeps its tables. If
    ''' the long pass is stopped, Run clears the flag afterwards and the short pass still runs.
    ''' </summary>
    Private Sub cmdStopGA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStopGA.Click
        Dim sASCIIExceptionInfo As String = String.Empty

        Try

            ' Set status values
            sbMainStatus.Panels.Item(0).Text = TL("Wait please...")
            sbMainStatus.Panels.Item(1).Text = TL("")
            mbStop = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sASCIIExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sASCIIExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Ties the text box to its checkbox. Unchecking disables the box and resets it to "0", so an
    ''' unchecked constraint carries a neutral value.
    ''' </summary>
    Private Sub chkProfit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkProfit.CheckedChanged
        Dim sASCIIExceptionInfo As String = String.Empty

        Try

            If chkProfit.Checked Then
                txtProfit.Enabled = True
            Else
                txtProfit.Enabled = False
                txtProfit.Text = "0"
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sASCIIExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sASCIIExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the profit checkbox: unchecking disables the box and resets it to "0".
    ''' </summary>
    Private Sub chkAPR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAPR.CheckedChanged
        Dim sASCIIExceptionInfo As String = String.Empty

        Try

            If chkAPR.Checked Then
                txtAPR.Enabled = True
            Else
                txtAPR.Enabled = False
                txtAPR.Text = "0"
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sASCIIExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sASCIIExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the reward/risk box.
    ''' </summary>
    Private Sub chkRewardRisk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRewardRisk.CheckedChanged
        Dim sASCIIExceptionInfo As String = String.Empty

        Try

            If chkRewardRisk.Checked Then
                txtRewardRisk.Enabled = True
            Else
                txtRewardRisk.Enabled = False
                txtRewardRisk.Text = "0"
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sASCIIExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sASCIIExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Unchecking resets the hit count to "1" instead of "0", unlike the other constraint boxes.
    ''' </summary>
    Private Sub chkHits_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHits.CheckedChanged
        Dim sASCIIExceptionInfo As String = String.Empty

        Try

            If chkHits.Checked Then
                txtHits.Enabled = True
            Else
                txtHits.Enabled = False
                txtHits.Text = "1"
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sASCIIExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sASCIIExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' One checkbox governs two boxes, the hit-rate value and its minimum profit. Both are enabled
    ''' together, and both are disabled and reset to "0" together.
    ''' </summary>
    Private Sub chkHitRate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHitRate.CheckedChanged
        Dim sASCIIExceptionInfo As String = String.Empty

        Try

            If chkHitRate.Checked Then
                txtHitRate.Enabled = True
                txtMinProfit.Enabled = True
            Else
                txtHitRate.Enabled = False
                txtMinProfit.Enabled = False
                txtHitRate.Text = "0"
                txtMinProfit.Text = "0"
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sASCIIExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sASCIIExceptionInfo, True)
        End Try
    End Sub


    ''' <summary>
    ''' Fills the plot with the stored history each time the form loads, including the load
    ''' triggered by Me.Show in Run.
    ''' </summary>
    Private Sub frmGARun_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sASCIIExceptionInfo As String = String.Empty

        Try
            ShowResults()
        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sASCIIExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sASCIIExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Closing while neither flag is set shows a notice and then raises both flags, so RunGA stops
    ''' and deletes its tables. The close is not cancelled.
    ''' </summary>
    Private Sub frmGARun_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim sASCIIExceptionInfo As String = String.Empty

        Try
            Dim sPrompt As String = TL("This run is being be aborted!")

            ' Run sets mbQuit before its own Me.Close, so a normal finish skips this notice.
            If Not mbQuit And Not mbStop Then
                MsgBox(sPrompt, MsgBoxStyle.OkOnly, TL("Reset"))
                ' Set status values
                sbMainStatus.Panels.Item(0).Text = TL("Wait please...")
                sbMainStatus.Panels.Item(1).Text = TL("")
                mbQuit = True
                mbStop = True
            End If
        Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sASCIIExceptionInfo)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sASCIIExceptionInfo, True)
        End Try
    End Sub


    ''' <summary>
    ''' Copies every stored setting into the controls. Each constraint checkbox is assigned before
    ''' its text box, so the handler's reset to "0" or "1" on unchecking is overwritten by the
    ''' stored value.
    ''' </summary>
    Private Sub DisplaySettings()
        Dim sGridTableName As String = moGeneticAlg.Name
        txtGenes.Text = TL(CStr(moGeneticAlg.Genes))
        txtIterations.Text = TL(CStr(moGeneticAlg.Iterations))
        txtReinitialize.Text = TL(CStr(moGeneticAlg.Reinitialize))
        chkAutomatic.Checked = moGeneticAlg.Automatic
        chkDontCare.Checked = moGeneticAlg.DontCare
        chkProfit.Checked = moGeneticAlg.ConstraintMinProfitEnabled
        txtProfit.Text = TL(CStr(moGeneticAlg.ConstraintMinProfit))
        chkAPR.Checked = moGeneticAlg.ConstraintMinAPREnabled
        txtAPR.Text = TL(CStr(moGeneticAlg.ConstraintMinAPR))
        txtRewardRisk.Text = TL(CStr(moGeneticAlg.ConstraintMinRewardRisk))
        chkHits.Checked = moGeneticAlg.ConstraintMinHitsEnabled
        txtHits.Text = TL(CStr(moGeneticAlg.ConstraintMinHits))
        chkHitRate.Checked = moGeneticAlg.ConstraintMinHitRateEnabled
        txtHitRate.Text = TL(CStr(moGeneticAlg.ConstraintMinHitRate))
        txtMinProfit.Text = TL(CStr(moGeneticAlg.ConstraintMinHRProfit))
        txtNumRules.Text = TL(CStr(moGeneticAlg.NoOfRules))
        txtMinGenes.Text = TL(CStr(moGeneticAlg.ConstraintMinNumActiveGenes))
        txtDiscretization.Text = TL(CStr(moGeneticAlg.Discretization))
        txtPopSize.Text = TL(CStr(moGeneticAlg.PopulationSize))
        txtMutation.Text = TL(CStr(moGeneticAlg.MutationRate))
        ' RunFor selects exactly one of the three direction buttons.
        optBoth.Checked = (moGeneticAlg.RunFor = CGeneticAlgorithm.enuRunFor.enuBoth)
        optLongs.Checked = (moGeneticAlg.RunFor = CGeneticAlgorithm.enuRunFor.enuLongs)
        optShorts.Checked = (moGeneticAlg.RunFor = CGeneticAlgorithm.enuRunFor.enuShorts)
        ' DataPeriod True means a custom date and False means the backtest period. Manual True
        ' selects manual stopping; False selects stopping after a fixed iteration count.
        optBackTest.Checked = Not (moGeneticAlg.DataPeriod)
        optCustomDate.Checked = moGeneticAlg.DataPeriod
        txtBarsPriorTo.Text = TL(CStr(moGeneticAlg.BarsPriorTo))
        txtLastDate.Text = TL(CStr(moGeneticAlg.LastDate))
        optManual.Checked = moGeneticAlg.Manual
        optMaxIter.Checked = Not (moGeneticAlg.Manual)
    End Sub

    ''' <summary>
    ''' Shows results from earlier runs without training. It reads each direction's stored history,
    ''' converts the Integer rule counts to Single for the plot, and draws both curves together.
    ''' </summary>
    Private Sub ShowResults()
        Dim afAvgFitness() As Single = Nothing
        Dim anNumRulesShort() As Single = Nothing
        Dim anNumRules() As Integer = Nothing
        Dim anNumRulesLong() As Single = Nothing
        Dim sTitle As String
        Dim nNumNeurons As Integer
        Dim nNumNeuronsEL As Integer

        ' Makes the form visible before filling it, so the plot control has a live surface.
        Me.Show()
        Me.Text = TL("Run Genetic Algorithm")

        DisplaySettings()

        ' Stop and Reset stay hidden here; Run shows them only while training.
        cmdStopGA.Visible = False
        cmdReset.Visible = False

        ' Get number of iterations: Longs
        moGeneticAlg.GetNoOfIterations(True, nNumNeurons)
        ' The history is read only when more than one iteration is stored. With one or none, the
        ' long arrays stay as they are and the plot gets Nothing for this series.
        If nNumNeurons > 1 Then
            ' Bounds 0..n give one slot per iteration number 1..n, with slot 0 spare. For example,
            ' nNumNeurons = 5 gives 6 elements.
            ReDim mafAvgFittestLong(0 To nNumNeurons)    ' Reserve space to store average fitness
            ReDim manNumRulesLong(0 To nNumNeurons)      ' Reserve space to store the number of rules - for ea. Iteration

            ' Retrieve iterations information from a table
            moGeneticAlg.GetInfo(True, mafAvgFittestLong, manNumRulesLong)
            ' Allocate vectors for ctlCurvePlot1
            ReDim anNumRulesLong(0 To manNumRulesLong.Length - 1)
            ' Array.CopyTo widens each Integer count into the Single array.
            manNumRulesLong.CopyTo(anNumRulesLong, 0)
        End If

        ' Get number of iterations: Shorts
        moGeneticAlg.GetNoOfIterations(False, nNumNeuronsEL)
        ' Same rule for the short history: it is loaded only when more than one iteration is
        ' stored.
        If nNumNeuronsEL > 1 Then
            ReDim afAvgFitness(0 To nNumNeuronsEL)    ' Reserve space to store average fitness
            ReDim anNumRules(0 To nNumNeuronsEL)      ' Reserve space to store the number of rules - for ea. Iteration

            ' Retrieve iterations information from a table
            moGeneticAlg.GetInfo(False, afAvgFitness, anNumRules)
            ' Allocate vectors for ctlCurvePlot1
            ReDim anNumRulesShort(0 To anNumRules.Length - 1)
            anNumRules.CopyTo(anNumRulesShort, 0)
        End If

        ' Figure out the title
        Select Case moGeneticAlg.FitnessType
            ' Maps the fitness type to the plot title. An unlisted type gets "?".
            Case CGeneticAlgorithm.enuFitnessType.enuProfit
                sTitle = TL("Profit per Trade")
            Case CGeneticAlgorithm.enuFitnessType.enuAPR
                sTitle = TL("APR")
            Case CGeneticAlgorithm.enuFitnessType.enuHitRate
                sTitle = TL("Hit Rate")
            Case CGeneticAlgorithm.enuFitnessType.enuSNR
                sTitle = TL("Signal To Noise Ratio")
            Case CGeneticAlgorithm.enuFitnessType.enuExcursion
                sTitle = TL("Profit vs. Excursion")
            Case CGeneticAlgorithm.enuFitnessType.enuWildersRisk
                sTitle = TL("Signal vs. Wilders Risk")
            Case CGeneticAlgorithm.enuFitnessType.enuOmniLanguage
                sTitle = TL("OmniLanguage Formula")
            Case Else
                sTitle = "?"
        End Select

        ' Long series first and short series second. A series that was not loaded passes as
        ' Nothing with its stored count.
        ctlCurvePlot1.Initialize(sTitle, TL("Rules Found"), TL("Iterations"), 0, False, nNumNeurons, Nothing, anNumRulesLong, mafAvgFittestLong, nNumNeuronsEL, anNumRulesShort, afAvgFitness, False)

    End Sub

    ''' <summary>
    ''' Runs a full training session: the long pass, then the short pass, then closing the form.
    ''' anSigTypes is indexed from 1 to Genes, so it needs at least Genes + 1 elements. bResume
    ''' continues from the stored iterations instead of starting over.
    ''' </summary>
    Public Sub Run(ByVal oGeneticAlg As CGeneticAlgorithm, ByVal anSigTypes() As Integer, ByVal bResume As Boolean)
        Dim sASCIIExceptionInfo As String = String.Empty

        Try
            Dim afData(,) As Single
            Dim afWildersRisk() As Single '12/05/2006
            Dim afReturns() As Single
            Dim afAPR() As Single
            Dim anBarsInTrade() As Integer
            Dim afSNR() As Single
            Dim afExcursion() As Single
            Dim afVBATarget() As Single

            Dim afLongRtns() As Single
            Dim i As Integer
            Dim lNumLongRecs As Long
            Dim lNumShortRecs As Long

            Dim nLabel As Integer

            ' The process queue is paused for the whole run; the Finally block below resumes it
            ' even when a step throws.
            goProcess.PauseQueue(True)
            Try
                goProcess.DoEvents(True)

                ' The algorithm must be assigned before Me.Show, because the Load handler reads it
                ' through ShowResults.
                moGeneticAlg = oGeneticAlg
                ' Loads the form (its Load shows the stored results) now that the algorithm is set.
                Me.Show()

                ' Now set the labels according to the new values of the settings
                DisplaySettings()

                ' nLabel records the last stage reached, so a failure log shows where the run
                ' stopped.
                nLabel = 1

                ' Locks every settings frame so that no value can change while the passes run.
                fraGenRules.Enabled = False
                fraConstraints.Enabled = False
                fraDataPeriod.Enabled = False
                fraGASettings.Enabled = False
                fraConvergence.Enabled = False
                cmdStopGA.Visible = True
                cmdReset.Visible = True
                cmdStopGA.Enabled = True
                cmdReset.Enabled = True

                ' Get values set by the user and configure the data array
                Me.Refresh()

                nLabel = 2

                Dim nNumLongs As Integer
                Dim nNumShorts As Integer

                ' Counts how many genes feed each direction. Don't-care genes count for both. For
                ' example, types (DontCare, Long, Short) give 2 longs and 2 shorts. GetDataSet
                ' selects genes with the same test, so these counts match its gene rows.
                For i = 1 To moGeneticAlg.Genes
                    Select Case anSigTypes(i)
                        Case CGeneticAlgorithm.enuSignalType.enuDontCareSignalType
                            nNumLongs = nNumLongs + 1
                            nNumShorts = nNumShorts + 1
                        Case CGeneticAlgorithm.enuSignalType.enuLongSignalType
                            nNumLongs = nNumLongs + 1
                        Case CGeneticAlgorithm.enuSignalType.enuShortSignalType
                            nNumShorts = nNumShorts + 1
                    End Select
                Next i

                nLabel = 3
                ' The long pass runs only when some gene feeds longs and RunFor is Longs or Both.
                If nNumLongs > 0 And moGeneticAlg.RunFor <> CGeneticAlgorithm.enuRunFor.enuShorts Then
                    txtNoGenes.Text = CStr(nNumLongs)

                    sbMainStatus.Panels.Item(0).Text = TL("Loading Long Data Samples.")
                    ' GetDataSet returns the number of rows it read, or 0 when nothing was loaded.
                    ' The value passed on is that count minus 1, and a result of 0 or less skips
                    ' the pass.
                    lNumLongRecs = GetDataSet(anSigTypes, _
                                               afData, _
                                               afReturns, _
                                               afAPR, _
                                               anBarsInTrade, _
                                               afSNR, _
                                               afExcursion, _
                                               afWildersRisk, _
                                               afVBATarget, _
                                               nNumLongs, _
                                               True) - 1


                    sbMainStatus.Panels.Item(0).Text = TL("Rescaling and Discretizing Long Data Samples.")

                    nLabel = 4
                    If lNumLongRecs > 0 Then
                        ReDim afLongRtns(0 To lNumLongRecs - 1)

                        ' Training starts only when RescaleDataSet returns True. SaveGrid then
                        ' receives the direction's gene count before RunGA runs.
                        If moGeneticAlg.RescaleDataSet(nNumLongs, lNumLongRecs, afData, True) Then
                            nLabel = 5

                            sbMainStatus.Panels.Item(0).Text = TL("Running Genetic Algorithm for Longs.")
                            moGeneticAlg.SaveGrid(nNumLongs, True)
                            RunGA(afData, afReturns, afAPR, anBarsInTrade, afSNR, afExcursion, afWildersRisk, afVBATarget, lNumLongRecs, True, nNumLongs, bResume, anSigTypes)

                            ' Clears a Stop from the long pass so that the short pass still runs.
                            ' A Reset keeps mbQuit set, so the short pass is skipped.
                            If Not mbQuit Then mbStop = False
                        End If

                        nLabel = 6
                    End If

                End If

                ' The short pass mirrors the long one. It also requires mbStop to be clear, so a
                ' Reset or close during the long pass skips it.
                If nNumShorts > 0 And moGeneticAlg.RunFor <> CGeneticAlgorithm.enuRunFor.enuLongs And Not mbStop Then
                    txtNoGenes.Text = CStr(nNumShorts)

                    sbMainStatus.Panels.Item(0).Text = TL("Loading Short Data Samples.")
                    ' GetDataSet redimensions the arrays without Preserve, so the long samples are
                    ' replaced here.
                    lNumShortRecs = GetDataSet(anSigTypes, _
                                              afData, _
                                              afReturns, _
                                              afAPR, _
                                              anBarsInTrade, _
                                              afSNR, _
                                              afExcursion, _
                                              afWildersRisk, _
                                              afVBATarget, _
                                              nNumShorts, _
                                              False) - 1

                    nLabel = 7
                    sbMainStatus.Panels.Item(0).Text = TL("Rescaling and Discretizing Short Data Samples.")
                    If lNumShortRecs > 0 Then
                        ReDim afLongRtns(0 To lNumShortRecs - 1)

                        If moGeneticAlg.RescaleDataSet(nNumShorts, lNumShortRecs, afData, False) Then
                            nLabel = 8

                            sbMainStatus.Panels.Item(0).Text = TL("Running Genetic Algorithm for Shorts.")
                            moGeneticAlg.SaveGrid(nNumShorts, False)
                            RunGA(afData, afReturns, afAPR, anBarsInTrade, afSNR, afExcursion, afWildersRisk, afVBATarget, lNumShortRecs, False, nNumShorts, bResume, anSigTypes)

                            nLabel = 9
                        End If
                    End If
                End If

                nLabel = 10
                ' After both passes, the status bar is disposed and the form is closed. RunGA
                ' checks sbMainStatus.FindForm before each status write.
                goProcess.DoEvents(True)
                ' Now everythins is complete comes the final stage: clean-up
                sbMainStatus.Dispose()
                ' Setting mbQuit before Me.Close keeps the Closing handler from showing its abort
                ' notice.
                mbQuit = True               ' Needs to be set to force the exit-sequence on the form
                Me.Close()

                nLabel = 11
            Catch oEx As Exception
                ' Logs the stage reached and whether the algorithm reference was missing, then
                ' rethrows the error wrapped in CException for the outer handler.
                Log("frmGARun.Run Label: {0}; {1}", nLabel, moGeneticAlg Is Nothing)
                Throw New CException(Err.Description, oEx)
            Finally
                goProcess.PauseQueue(False)
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sASCIIExceptionInfo)
            ' Passes False as the last LogError argument, where the event handlers pass True.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                       "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sASCIIExceptionInfo, False)
        End Try

    End Sub


    ''' <summary>
    ''' Loads one direction's samples into the ByRef arrays and returns the number of rows read. It
    ''' returns 0 when the algorithm reports no data points or when the query returns no table.
    ''' afData holds one row per selected gene and one column per record.
    ''' </summary>
    Private Function GetDataSet( _
        ByVal anSigTypes() As Integer, _
        ByRef afData(,) As Single, _
        ByRef afProfit() As Single, _
        ByRef afAPR() As Single, _
        ByRef anBarsInTrade() As Integer, _
        ByRef afSNR() As Single, _
        ByRef afExcursion() As Single, _
        ByRef afWildersRisk() As Single, _
        ByRef afVBATarget() As Single, _
        ByVal nNumGenes As Integer, _
        ByVal bLong As Boolean _
        ) As Integer 'total number of records

        Dim sSQL As String, sTable As String, oConn As CADOConnection, oDt As DataTable
        Dim nNumDatPoints As Integer, i As Integer, j As Integer, nNumber As Integer
        ' The declared size comes from the algorithm, not from the query, so every array is sized
        ' by this count.
        nNumDatPoints = moGeneticAlg.GetDataSetSize(IIf(bLong, CGeneticAlgorithm.enuRunFor.enuLongs, CGeneticAlgorithm.enuRunFor.enuShorts))
        If nNumDatPoints <= 0 Then Exit Function

        ' ReDim without Preserve discards whatever the arrays held before.
        ReDim afData(0 To nNumGenes - 1, 0 To nNumDatPoints - 1)    ' Are we going to lose the previous samples, if any ?
        ReDim afProfit(0 To nNumDatPoints - 1)
        ReDim afAPR(0 To nNumDatPoints - 1)
        ReDim anBarsInTrade(0 To nNumDatPoints - 1)
        ReDim afSNR(0 To nNumDatPoints - 1)
        ReDim afExcursion(0 To nNumDatPoints - 1)
        ReDim afWildersRisk(0 To nNumDatPoints - 1)
        ReDim afVBATarget(0 To nNumDatPoints - 1)

        ' Closing brackets in the name are doubled so that the bracket-quoted identifier stays
        ' intact.
        sTable = moGeneticAlg.Name & "_Data"

        ' Rows of signal type 0 (don't care) are shared by both directions; type 1 adds long rows
        ' and type 2 adds short rows. For example, the short query ends "WHERE [SignalType] = 0 OR
        ' [SignalType] = 2".
        sSQL = "SELECT * " & _
               "FROM [" & Replace(sTable, "]", "]]") & "] " & _
               "WHERE [SignalType] = 0 OR [SignalType] = " & IIf(bLong, 1, 2)

        ' Opens an OLE DB connection to the database file at the algorithm's Path.
        oConn = New VTUtility70.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & moGeneticAlg.Path)
        oConn.Open()

        oDt = oConn.GetDataTable(sSQL, sTable)


        ' With no table returned, the connection is released and the function returns its default
        ' 0.
        If oDt Is Nothing Then
            ' No records found for the direction specified
            oConn.Close()
            oConn.Dispose()
            oConn = Nothing
            Exit Function
        End If

        ' Each output column is chosen by direction suffix; for example, a long run reads
        ' ProfitLong and a short run reads ProfitShort.
        For i = 0 To oDt.Rows.Count - 1
            ' Fill the genes and output values
            afProfit(i) = CSng(oDt.Rows(i)(IIf(bLong, "ProfitLong", "ProfitShort")))
            afAPR(i) = CSng(oDt.Rows(i)(IIf(bLong, "APRLong", "APRShort")))
            anBarsInTrade(i) = CInt(oDt.Rows(i)(IIf(bLong, "BarsInTradeLong", "BarsInTradeShort")))
            afSNR(i) = CSng(oDt.Rows(i)(IIf(bLong, "SNRLong", "SNRShort")))
            afExcursion(i) = CSng(oDt.Rows(i)(IIf(bLong, "ExcursionLong", "ExcursionShort")))
            afWildersRisk(i) = CSng(oDt.Rows(i)(IIf(bLong, "WildersRiskLong", "WildersRiskShort")))          ' Get Wilder's risk values
            afVBATarget(i) = CSng(oDt.Rows(i)(IIf(bLong, "VBATargetLong", "VBATargetShort")))
            ' Packs the selected genes into consecutive rows of afData. For example, with types
            ' (DontCare, Long, Short) a long run stores Gene1 in row 0 and Gene2 in row 1, and a
            ' short run stores Gene1 and Gene3.
            nNumber = 0
            For j = 1 To moGeneticAlg.Genes
                If anSigTypes(j) = CGeneticAlgorithm.enuSignalType.enuDontCareSignalType Or IIf(bLong, anSigTypes(j) = CGeneticAlgorithm.enuSignalType.enuLongSignalType, anSigTypes(j) = CGeneticAlgorithm.enuSignalType.enuShortSignalType) Then
                    afData(nNumber, i) = CSng(oDt.Rows(i)("Gene" & j))
                    nNumber = nNumber + 1
                End If
            Next j
            ' Progress shows every 250 rows as a percentage of the declared size. For example, i =
            ' 250 out of 1000 shows "25.0".
            If i Mod 250 = 0 Then sbMainStatus.Panels(0).Text = TL("Loading " & IIf(bLong, "Long", "Short") & " Data Samples (%1%).", Format(i / nNumDatPoints * 100, "#.0"))
        Next i

        oDt.Dispose()
        oDt = Nothing
        oConn.Close()
        oConn.Dispose()
        oConn = Nothing

        ' After the loop, i equals the number of rows read.
        GetDataSet = i
    End Function

    '++ Genetic Algorithm: related stuff

    '-------------------------------------------------------------------------------

    Private Sub RunGA(ByRef anDataSet(,) As Single, _
                  ByVal afProfit() As Single, _
                  ByVal afAPR() As Single, _
                  ByVal anBarsInTrade() As Integer, _
                  ByVal afSNR() As Single, _
                  ByVal afExcursion() As Single, _
                  ByVal afWildersRisk() As Single, _
                  ByVal afVBATarget() As Single, _
                  ByVal lNumRecs As Long, _
                  ByVal bLong As Boolean, _
                  ByVal nGenes As Integer, _
                  ByVal bResume As Boolean, _
                  ByVal anSignalTypes() As Integer)      ' Added bResume

        ' RunGA trains one direction. It starts a population, optionally reloads stored history
        ' and rules, and then loops through evolve, fitness, ranking, optional reinitialization,
        ' plot and save. The loop ends on Stop or when the iteration budget is used up.
        Dim afAvgFittest() As Single = Nothing   ' Average fitness of fittest rules
        Dim anNumRules() As Integer = Nothing   ' Average number of rules discovered
        Dim fFittest As Single, nNumRules As Integer
        Dim nNumIterations As Integer
        Dim nStartIter As Integer = 0

        ' Both flags are cleared at the start of each pass, so only a button press or a close
        ' during this pass can end it.
        mbQuit = False
        mbStop = False

        ' The first argument is True here and False in the loop's periodic reinitialization.
        moGeneticAlg.InitializePopulation(True, nGenes, bLong)

        ' Resume training if "Continue learning" option was enabled
        If bResume Then
            ' On resume, the stored history is reloaded, and the good rules are reloaded only if
            ' the last stored iteration found any. If it found none, training restarts from an
            ' empty rule set while the iteration numbering still continues.
            sbMainStatus.Panels.Item(0).Text = TL("Loading existing " & IIf(bLong, "Long", "Short") & " Rules.")

            moGeneticAlg.GetNoOfIterations(bLong, nNumIterations)
            If nNumIterations > 0 Then
                ReDim afAvgFittest(0 To nNumIterations)  ' Reserve space to store average fitness
                ReDim anNumRules(0 To nNumIterations)    ' Reserve space to store the number of rules - for ea. Iteration

                ' Retrieve iterations information from a table
                moGeneticAlg.GetInfo(bLong, afAvgFittest, anNumRules)

                ' If the number of rules is zero, we really cannot resume (starting from zero anyway), otherwise
                ' start the next iteration
                If anNumRules(nNumIterations) > 0 Then moGeneticAlg.LoadGoodRules(bLong, nGenes)
            End If

            ' The number of iterations to start from
            nStartIter = nNumIterations
        End If


        ' Shows the reloaded history before the first new iteration. On a fresh run the arrays are
        ' Nothing and the count is 0.
        PlotCurve(bLong, nNumIterations, anNumRules, afAvgFittest)

        Do
            ' Iterations are numbered from 1. A resumed run continues after the stored count; for
            ' example, 40 stored iterations make the next one 41.
            nNumIterations = nNumIterations + 1      ' The very first really starts from 1 not 0

            ' ReDim Preserve grows the history by one slot per iteration. On a fresh run it also
            ' creates the arrays from Nothing.
            ReDim Preserve afAvgFittest(0 To nNumIterations)
            ReDim Preserve anNumRules(0 To nNumIterations)

            ' Each iteration evolves, computes fitness over all records, and ranks the population.
            ' The ranking returns the average fitness and sets the rule count and the best
            ' fitness.
            moGeneticAlg.Evolve(bLong, nGenes)

            ' Calculate the fitness value for each chromosome (gramma)
            moGeneticAlg.CalculateFitness(anDataSet, afProfit, afAPR, anBarsInTrade, afSNR, afExcursion, afWildersRisk, afVBATarget, lNumRecs, nGenes)
            afAvgFittest(nNumIterations) = moGeneticAlg.OrderByFitness(nNumRules, bLong, nGenes, fFittest)
            anNumRules(nNumIterations) = nNumRules

            ' Now re-Initialize the population to speed up convergence
            If Math.IEEERemainder(nNumIterations, moGeneticAlg.Reinitialize) = 0 Then
                ' Runs when the iteration number is a multiple of Reinitialize; an interval of 10
                ' reinitializes at 10, 20 and 30. Math.IEEERemainder with a zero interval yields
                ' NaN, which never equals 0.
                moGeneticAlg.InitializePopulation(False, nGenes, bLong)
            End If

            If bLong Then
                ' Clones each long iteration into the fields, so the later short pass can still
                ' plot the long curve.
                mafAvgFittestLong = CType(afAvgFittest.Clone(), Single())
                manNumRulesLong = CType(anNumRules.Clone(), Integer())
                mnLongIterations = nNumIterations
            End If

            ' Status is written only while the status bar still belongs to a form.
            If Not sbMainStatus.FindForm Is Nothing Then
                ' Fitness is rounded to two places; the second panel shows the rule count and the
                ' best fitness to two decimals.
                sbMainStatus.Panels.Item(0).Text = TL("Running GA for " & IIf(bLong, "Longs", "Shorts") & " - Iteration: " & nNumIterations & ". Fitness: " & Math.Round(afAvgFittest(nNumIterations), 2) & " %.")
                sbMainStatus.Panels.Item(1).Text = TL("%1 rules found (%2).", nNumRules, Format(fFittest, "#.00"))

            End If

            ' Iteration 1 creates the info table instead of plotting, so the table exists before
            ' the first SaveInfo below. A resumed run starts above 1, so it plots and reuses its
            ' stored table.
            If nNumIterations > 1 Then
                ' Now reflect the results on the screen
                PlotCurve(bLong, nNumIterations, anNumRules, afAvgFittest)
            Else
                ' Put together the Info table
                moGeneticAlg.CreateInfoTable(bLong)
            End If

            ' Each iteration's row is saved right away, so a stopped or resumed run keeps all
            ' finished iterations.
            moGeneticAlg.SaveInfo(bLong, nNumIterations, afAvgFittest(nNumIterations), nNumRules, anSignalTypes)

            ' The loop body always runs at least once. Afterwards it repeats until mbStop is set,
            ' or, when not manual, until the run reaches nStartIter + Iterations. For example,
            ' resuming from 40 with 100 iterations ends after iteration 140.
            goProcess.DoEvents(True)
        Loop While Not mbStop And _
                (moGeneticAlg.Manual Or nNumIterations < nStartIter + moGeneticAlg.Iterations)

        ' A Reset or close during the pass discards the tables of both directions, not only this
        ' pass's direction.
        If mbQuit Then
            moGeneticAlg.DeleteGridTable(True)
            moGeneticAlg.DeleteGridTable(False)
            moGeneticAlg.DeleteRulesTable(True)
            moGeneticAlg.DeleteRulesTable(False)
            moGeneticAlg.DeleteInfoTable(True)
            moGeneticAlg.DeleteInfoTable(False)
        End If


    End Sub

    ' Plot the intermediate results on the screen
    '
    Private Sub PlotCurve(ByVal bLong As Boolean, ByVal nIterations As Integer, ByVal anNumRules() As Integer, ByVal afAvgFitness() As Single)
        ' Redraws the plot during training. The Integer rule counts are converted into Single
        ' arrays for the control.
        Dim anNumRulesLong() As Single = Nothing
        Dim anNumRulesShort() As Single = Nothing
        Dim sTitle As String

        ' Since the curve plot is used for both long and short rules, give it a little intelligence
        Select Case moGeneticAlg.FitnessType
            Case CGeneticAlgorithm.enuFitnessType.enuProfit
                sTitle = TL("Profit per Trade")
            Case CGeneticAlgorithm.enuFitnessType.enuAPR
                sTitle = TL("APR")
            Case CGeneticAlgorithm.enuFitnessType.enuHitRate
                sTitle = TL("Hit Rate")
            Case CGeneticAlgorithm.enuFitnessType.enuSNR
                sTitle = TL("Signal To Noise Ratio")
            Case CGeneticAlgorithm.enuFitnessType.enuExcursion
                sTitle = TL("Profit vs. Excursion")
            Case CGeneticAlgorithm.enuFitnessType.enuWildersRisk
                sTitle = TL("Signal vs. Wilders Risk")
            Case CGeneticAlgorithm.enuFitnessType.enuOmniLanguage
                sTitle = TL("OmniLanguage Formula")
            Case Else
                sTitle = "?"
        End Select

        ' A long pass draws only its own series and leaves the short series empty.
        If bLong Then
            If Not anNumRules Is Nothing Then
                ReDim anNumRulesLong(0 To anNumRules.Length - 1)
                anNumRules.CopyTo(anNumRulesLong, 0)
            End If
            ctlCurvePlot1.Initialize(sTitle, TL("Rules Found"), TL("Iterations"), 0, False, nIterations, Nothing, anNumRulesLong, afAvgFitness, 0, Nothing, Nothing, False)
        Else
            ' A short pass redraws the long history stored in the fields beside its own series, so
            ' both curves stay visible.
            If Not manNumRulesLong Is Nothing Then
                ReDim anNumRulesLong(0 To manNumRulesLong.Length - 1)
                manNumRulesLong.CopyTo(anNumRulesLong, 0)
            End If

            If Not anNumRules Is Nothing Then
                ReDim anNumRulesShort(0 To anNumRules.Length - 1)
                anNumRules.CopyTo(anNumRulesShort, 0)
            End If

            ctlCurvePlot1.Initialize(sTitle, TL("Rules Found"), TL("Iterations"), 0, False, mnLongIterations, Nothing, anNumRulesLong, mafAvgFittestLong, nIterations, anNumRulesShort, afAvgFitness, False)
        End If

        ' Refresh repaints the control right away instead of waiting for the next paint message.
        ctlCurvePlot1.Refresh()
    End Sub

End Class
