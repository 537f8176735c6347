' Edits the 3D map's display preferences in a modal dialog: transformation colors and saturations,
' opaqueness levels, ambient light, floor and text colors, display and signal toggles, and the
' blink duration. Initialize copies the current values from the shared goTransform and
' goUserInterface objects into the controls. Each control handler writes its change straight back
' to those objects and re-renders, so the world previews every edit live. The mbInitializing flag
' stops the handlers from reacting while Initialize fills the controls, and mbDirty records
' whether anything changed. OK validates and saves the preferences, while any other close reloads
' the saved preferences and so discards the previewed edits, after asking the user to confirm when
' changes exist.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports VTProcess70
Imports VTUtility70
Imports VTBase70


''' <summary>
''' ComClassAttribute supplies the class, interface and event IDs used to expose this form's public
''' members to COM. Display is the only public method declared here.
''' </summary>
<ComClass("1CB2C24A-FB40-42fc-B710-3A1C19FBCA25", "3D859738-5775-4a5a-8A9F-E684922B32BA", "1A6561D5-3731-43ba-AF35-F5B13FE6B2E9")> Public Class frmEditMapProperties
    Inherits VTBase70.frmBase

    ''' <summary>
    ''' Starts True so that ValueChanged events raised while the designer builds the controls are
    ''' ignored before Load runs Initialize. Initialize sets it True again and clears it in its
    ''' Finally block, even when loading fails.
    ''' </summary>
    Private mbInitializing As Boolean = True
    ''' <summary>
    ''' Set only by cmdOK_Click after validation passes. While it is False, FormClosing may ask for
    ''' confirmation and FormClosed reloads the stored preferences, undoing the live previews.
    ''' </summary>
    Private mbOK As Boolean

    ''' <summary>
    ''' Set by every handler that pushes a change into goTransform or goUserInterface, and cleared
    ''' at the end of Initialize. It only decides whether FormClosing asks before discarding
    ''' changes.
    ''' </summary>
    Private mbDirty As Boolean

    ''' <summary>
    ''' Fills the controls from the live objects before the dialog is shown. Any exception raised by
    ''' Initialize is logged rather than allowed to stop the form from loading.
    ''' </summary>
    Private Sub frmEditMapProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sFilter As String
        sFilter = String.Empty

        Try

            Initialize()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            ' The When filter runs before the stack unwinds, which is while
            ' Marshal.GetExceptionPointers can still see the exception record. The exception is
            ' caught and logged only when the filter returns True, and sFilter, which was passed
            ' to the filter, is appended after the managed stack trace. Every handler in this form
            ' uses the same pattern.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Closing can be vetoed only when every condition below holds. Closes caused by the OK button,
    ''' by the application or by Windows shutdown always go through without a prompt.
    ''' </summary>
    Private Sub frmEditMapProperties_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim sFilter As String
        sFilter = String.Empty

        Try
            '*** ONLY CLOSE IF THEY WANT TO LOSE THEIR CHANGES
            If mbDirty Then
                ' The OK path sets mbOK before calling Close, so an accepted dialog is never asked
                ' about losing changes.
                If Not mbOK Then
                    ' Only a close started by the user (Cancel, the title-bar X, Alt+F4) is
                    ' prompted, because the other close reasons cannot show a dialog and wait for
                    ' an answer.
                    If e.CloseReason = CloseReason.UserClosing Then
                        ' The prompt is Yes/No/Cancel, and both No and Cancel keep the form open.
                        ' Only an explicit Yes lets the close continue, after which FormClosed
                        ' rolls the changes back.
                        If MsgBox(TL("Cancel your changes?"), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, TL("Cancel?")) <> MsgBoxResult.Yes Then
                            ' Setting Cancel leaves the form open with every previewed change
                            ' still applied to the world.
                            e.Cancel = True
                        End If
                    End If
                End If
            End If

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try

    End Sub

    ''' <summary>
    ''' Runs after every close, whether the dialog was accepted or cancelled. The debug coloring
    ''' switched on by the color and saturation handlers is always turned off here.
    ''' </summary>
    Private Sub frmEditMapProperties_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim sFilter As String
        sFilter = String.Empty

        Try
            goUserInterface.DisplayDebugColors = False
            ' The handlers applied each edit to goTransform and goUserInterface immediately, so a
            ' dialog that was not accepted must reload the last saved preferences to undo them.
            ' After the reload, the color bar, the world geometry and the view are rebuilt in that
            ' order so the restored colors become visible.
            If Not mbOK Then
                ' goSecurity.AuthorizedRT is passed through to the transform's preference loader
                ' unchanged.
                goTransform.LoadUserPreferences(goSecurity.AuthorizedRT)                '*** LOAD THE PREFERENCES ON EXIT
                goUserInterface.LoadUserPreferences()                                   '*** LOAD THE PREFERENCES ON EXIT
                Call UpdateTranslateColors()
                ' The color bar is rebuilt first because the world update just below uses the
                ' translate colors that UpdateTranslateColors stores in goUserInterface.
                goWorld.UpdateWorld(True)
                goUserInterface.Render()
            End If

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts the dialog. Nothing happens if validation fails, and the form stays open so the user
    ''' can correct the blink value.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If Not ValidateForm() Then Exit Sub
            ' This must be set before Close. FormClosing and FormClosed read it to skip the prompt
            ' and the rollback, and with the order reversed the accepted changes would be reloaded
            ' away.
            mbOK = True
            ' The controls have already pushed every value into the live objects, so saving only
            ' persists their current state. SaveSettings does nothing while mbInitializing is
            ' True.
            SaveSettings()
            Me.Close()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try

    End Sub

    ''' <summary>
    ''' Only closes the form. The confirmation prompt and the rollback of previewed changes are
    ''' handled by FormClosing and FormClosed.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            Me.Close()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes hard-coded default values straight into the live objects and previews them, then
    ''' reloads the controls from those objects. The defaults are not saved unless the user later
    ''' presses OK.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try
            ' Colors are written in the same stored form that the pickers produce by passing a
            ' Color's ARGB value through CUtility.ReverseColor.
            goTransform.ColorUp = &HFF00FF00
            goTransform.ColorMedian = &HFFC0C0C0
            goTransform.ColorDown = &HFF0000FF
            goTransform.ColorHighLight = &HFFFF0000
            ' The arguments are the body and roof saturations, in the same order that
            ' hscBodyColorMultiplier and hscRoofColorMultiplier pass them.
            goTransform.SetSaturation(500, 500)
            ' Opaqueness values are fractions, and Initialize shows them on the scroll bars as
            ' percentages. For example, 0.45 becomes a scroll value of 45.
            goUserInterface.Opaqueness = 0.45
            goUserInterface.PlaneOpaqueness = 0.8
            goUserInterface.GroupOpaqueness = 0.2
            goUserInterface.DisplayWorldGrid = False
            ' RGB(64, 64, 64) is 4210752 (&H404040). Initialize reads back its low byte, 64, as
            ' the ambient light scroll value, which matches what hscAmbientLight_ValueChanged
            ' builds from a scroll value of 64.
            goUserInterface.D3DAmbientLight = RGB(64, 64, 64)
            ' The floor color is written as (255, 255, 255), so the blue, green and red order of
            ' PlaneSetColor has no effect for this value.
            goUserInterface.PlaneSetColor(255, 255, 255)
            goUserInterface.TextColor = &HFF800000

            ' The properties below are written directly to goUserInterface. Initialize copies them
            ' back into the check boxes, so the controls do not have to be set here one by one.
            goUserInterface.TextVisible = False
            goUserInterface.DisplayTooltips = True
            goUserInterface.MouseInfoEnabled = True
            ' Setting Checked in code does not raise the Click event, so this assignment does not
            ' run chkShowGrid_Click. The grid is switched on by the property assignment below
            ' instead.
            chkShowGrid.Checked = True
            goUserInterface.DisplayWorldGrid = True
            goUserInterface.DisplayNewSignals = True
            goUserInterface.DisplayReinforcedSignals = False
            goUserInterface.DisplayInTradeSignals = False
            goUserInterface.DisplayExitSignals = False
            ' mbInitializing is False at this point, so this assignment raises
            ' txtNumBlinkSeconds_TextChanged. That handler is what stores 60 in
            ' goUserInterface.NumBlinkSeconds and re-renders.
            txtNumBlinkSeconds.Text = "60"

            ' The color bar is rebuilt before the world update so the world picks up the default
            ' transformation colors and saturations.
            Call UpdateTranslateColors()
            goWorld.UpdateWorld(True)
            goUserInterface.Render()
            ' Initialize copies every default back into the controls while mbInitializing
            ' suppresses their handlers. It also clears mbDirty.
            Call Initialize()
            ' This must come after Initialize, which resets mbDirty to False. Otherwise closing
            ' without OK would discard the defaults without asking.
            mbDirty = True

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user pick the "up" transformation color. The world is shown in debug colors while
    ''' the dialog is open, and it is rebuilt only when a color is accepted.
    ''' </summary>
    Private Sub cmdUpColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpColor.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            Call UpdateTranslateColors()
            ' Debug coloring stays on after this method returns. It is switched off only when the
            ' form closes.
            goUserInterface.DisplayDebugColors = True
            goUserInterface.Render()

            Dim colorResult As System.Drawing.Color
            ' The stored value is converted by CUtility.ReverseColor into the ARGB layout that
            ' Color.FromArgb expects. The same call is applied in the opposite direction when the
            ' picked color is stored back.
            colorResult = color.FromArgb(CUtility.ReverseColor(goTransform.ColorUp))
            ' PickColor returns False when the dialog is cancelled, and then nothing is changed
            ' and the form stays clean.
            If PickColor(colorResult) Then

                mbDirty = True

                lblUpColor.BackColor = colorResult

                ' ToArgb includes the alpha byte, so the stored value keeps whatever alpha the
                ' picked Color carries.
                goTransform.ColorUp = CUtility.ReverseColor(colorResult.ToArgb())

                Call UpdateTranslateColors()

                ' The world rebuild runs between Busy and Done so the mouse cursor shows the wait.
                ' Done is not reached if UpdateWorld or Render throws.
                goMouse.Busy()
                goWorld.UpdateWorld(True)
                goUserInterface.Render()
                goMouse.Done()

            End If

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as cmdUpColor_Click, but for the median color and its label.
    ''' </summary>
    Private Sub cmdMedianColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMedianColor.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            Call UpdateTranslateColors()
            goUserInterface.DisplayDebugColors = True
            goUserInterface.Render()

            Dim colorResult As System.Drawing.Color
            colorResult = color.FromArgb(CUtility.ReverseColor(goTransform.ColorMedian))

            If PickColor(colorResult) Then

                mbDirty = True

                lblMedianColor.BackColor = colorResult
                goTransform.ColorMedian = CUtility.ReverseColor(colorResult.ToArgb())

                Call UpdateTranslateColors()

                goMouse.Busy()
                goWorld.UpdateWorld(True)
                goUserInterface.Render()
                goMouse.Done()

            End If

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as cmdUpColor_Click, but for the down color and its label.
    ''' </summary>
    Private Sub cmdDownColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownColor.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            Call UpdateTranslateColors()
            goUserInterface.DisplayDebugColors = True
            goUserInterface.Render()

            Dim colorResult As System.Drawing.Color
            colorResult = color.FromArgb(CUtility.ReverseColor(goTransform.ColorDown))

            If PickColor(colorResult) Then

                mbDirty = True

                lblDownColor.BackColor = colorResult
                goTransform.ColorDown = CUtility.ReverseColor(colorResult.ToArgb())

                Call UpdateTranslateColors()

                goMouse.Busy()
                goWorld.UpdateWorld(True)
                goUserInterface.Render()
                goMouse.Done()

            End If

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Changes the highlight color and its label only. Unlike the other transformation colors, it
    ''' does not rebuild the color bar or the world, and it does not switch on debug coloring.
    ''' </summary>
    Private Sub cmdHighlightColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHighlightColor.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            Dim colorResult As System.Drawing.Color
            colorResult = color.FromArgb(CUtility.ReverseColor(goTransform.ColorHighLight))
            If PickColor(colorResult) Then

                mbDirty = True

                lblHighLightColor.BackColor = colorResult
                goTransform.ColorHighLight = CUtility.ReverseColor(colorResult.ToArgb())

            End If

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reads both saturation scroll bars together, so changing either one sends the current pair to
    ''' SetSaturation.
    ''' </summary>
    Private Sub hscBodyColorMultiplier_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hscBodyColorMultiplier.ValueChanged
        Dim sFilter As String
        sFilter = String.Empty

        Try

            ' Setting Value in code raises ValueChanged, so this guard keeps Initialize from
            ' marking the form dirty or rebuilding the world while it loads the saturations.
            If mbInitializing Then Exit Sub

            mbDirty = True

            Call UpdateTranslateColors()

            goUserInterface.DisplayDebugColors = True
            ' Debug coloring is switched on before the rebuild so the new saturation is previewed
            ' in that mode.
            goTransform.SetSaturation(hscBodyColorMultiplier.Value, hscRoofColorMultiplier.Value)

            ' Rebuilds the continuous color bar from the new saturation so that UpdateWorld below
            ' uses the new colors.
            Call UpdateTranslateColors()

            goWorld.UpdateWorld(True)
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try

    End Sub

    ''' <summary>
    ''' Scroll is raised during user dragging and ValueChanged whenever Value changes, so both
    ''' events share the same body. A single user change can therefore rebuild the world more than
    ''' once.
    ''' </summary>
    Private Sub hscBodyColorMultiplier_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles hscBodyColorMultiplier.Scroll
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If mbInitializing Then Exit Sub

            mbDirty = True

            Call UpdateTranslateColors()

            goUserInterface.DisplayDebugColors = True
            goTransform.SetSaturation(hscBodyColorMultiplier.Value, hscRoofColorMultiplier.Value)

            Call UpdateTranslateColors()

            goWorld.UpdateWorld(True)
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub


    ''' <summary>
    ''' Maps the scroll value to a fraction by dividing by 100. For example, a value of 20 gives
    ''' 0.2. Unlike the control and floor opaqueness, the world is rebuilt before rendering.
    ''' </summary>
    Private Sub hscGroupOpaqueness_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hscGroupOpaqueness.ValueChanged
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If mbInitializing Then Exit Sub

            mbDirty = True

            goUserInterface.GroupOpaqueness = hscGroupOpaqueness.Value / 100
            goWorld.UpdateWorld(True)
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same body as hscGroupOpaqueness_ValueChanged, for changes made by dragging.
    ''' </summary>
    Private Sub hscGroupOpaqueness_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hscGroupOpaqueness.Scroll
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If mbInitializing Then Exit Sub

            mbDirty = True

            goUserInterface.GroupOpaqueness = hscGroupOpaqueness.Value / 100
            goWorld.UpdateWorld(True)
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Click is raised only by user interaction, and Checked has already changed by then, so the
    ''' handler needs no mbInitializing guard.
    ''' </summary>
    Private Sub chkShowGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowGrid.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            ' Marks the form dirty even when the click leaves the value as it was.
            mbDirty = True

            goUserInterface.DisplayWorldGrid = chkShowGrid.Checked
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the group name text in the world.
    ''' </summary>
    Private Sub chkGroupNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGroupNames.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            mbDirty = True

            goUserInterface.TextVisible = chkGroupNames.Checked
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the symbol information shown on mouse-over.
    ''' </summary>
    Private Sub chkDisplaySymbolInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDisplaySymbolInfo.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            mbDirty = True

            goUserInterface.MouseInfoEnabled = chkDisplaySymbolInfo.Checked
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Like the other check-box handlers, it marks the form dirty and re-renders. Initialize sets
    ''' this box with the same inversion.
    ''' </summary>
    Private Sub chkAutoSortPlateCylinders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoSortPlateCylinders.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            ' This box is inverted: checked means auto-sort is off. Either change marks the
            ' form dirty and re-renders.
            goUserInterface.AutoSortPlateCylinders = Not chkAutoSortPlateCylinders.Checked

            mbDirty = True
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Switches tooltips in goUserInterface on or off.
    ''' </summary>
    Private Sub chkDisplayTooltips_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDisplayTooltips.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            mbDirty = True

            goUserInterface.DisplayTooltips = chkDisplayTooltips.Checked
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each signal check box switches the matching Display property in goUserInterface and
    ''' re-renders.
    ''' </summary>
    Private Sub chkDisplayExitSignals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDisplayExitSignals.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            mbDirty = True

            goUserInterface.DisplayExitSignals = chkDisplayExitSignals.Checked
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the display of in-trade signals.
    ''' </summary>
    Private Sub chkDisplayInTradeSignals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDisplayInTradeSignals.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            mbDirty = True

            goUserInterface.DisplayInTradeSignals = chkDisplayInTradeSignals.Checked
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the display of new long/short signals.
    ''' </summary>
    Private Sub chkDisplayNewSignals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDisplayNewSignals.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            mbDirty = True

            goUserInterface.DisplayNewSignals = chkDisplayNewSignals.Checked
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub
    ''' <summary>
    ''' Switches the display of reinforced signals.
    ''' </summary>
    Private Sub chkDisplayReinforcedSignals_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDisplayReinforcedSignals.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            mbDirty = True

            goUserInterface.DisplayReinforcedSignals = chkDisplayReinforcedSignals.Checked
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the blink duration while the user types. Text that is not numeric or is negative is
    ''' skipped without a message, and ValidateForm reports it when OK is pressed.
    ''' </summary>
    Private Sub txtNumBlinkSeconds_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNumBlinkSeconds.TextChanged
        Dim sFilter As String
        sFilter = String.Empty

        Try

            ' Initialize sets this text box, and that would raise TextChanged without this guard.
            If mbInitializing Then Exit Sub

            ' IsNumeric also rejects the empty text left by deleting every character, so clearing
            ' the box keeps the previous duration.
            If Not IsNumeric(txtNumBlinkSeconds.Text) Then Exit Sub

            ' The check uses CSng so that decimal input is compared before it is rounded.
            If (CSng(txtNumBlinkSeconds.Text) < 0) Then Exit Sub

            mbDirty = True

            ' CInt uses banker's rounding, so "2.5" stores 2 and "3.5" stores 4.
            goUserInterface.NumBlinkSeconds = CInt(txtNumBlinkSeconds.Text)
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same body as the body saturation handlers. Both scroll bars are read together and sent to
    ''' SetSaturation.
    ''' </summary>
    Private Sub hscRoofColorMultiplier_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hscRoofColorMultiplier.ValueChanged
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If mbInitializing Then Exit Sub

            mbDirty = True

            Call UpdateTranslateColors()

            goUserInterface.DisplayDebugColors = True
            goTransform.SetSaturation(hscBodyColorMultiplier.Value, hscRoofColorMultiplier.Value)

            Call UpdateTranslateColors()

            goWorld.UpdateWorld(True)
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the roof saturation scroll bar while it is dragged.
    ''' </summary>
    Private Sub hscRoofColorMultiplier_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hscRoofColorMultiplier.Scroll
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If mbInitializing Then Exit Sub

            mbDirty = True
            Call UpdateTranslateColors()

            goUserInterface.DisplayDebugColors = True
            goTransform.SetSaturation(hscBodyColorMultiplier.Value, hscRoofColorMultiplier.Value)

            Call UpdateTranslateColors()

            goWorld.UpdateWorld(True)
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the scroll value to the overall opaqueness by dividing by 100. Initialize fills this
    ''' scroll bar from ChartBookOpaqueness.
    ''' </summary>
    Private Sub hscControlOpaqueness_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hscControlOpaqueness.ValueChanged
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If mbInitializing Then Exit Sub

            mbDirty = True

            ' Only re-renders. The world is not rebuilt for this setting.
            goUserInterface.Opaqueness = hscControlOpaqueness.Value / 100
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the control opaqueness scroll bar while it is dragged.
    ''' </summary>
    Private Sub hscControlOpaqueness_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hscControlOpaqueness.Scroll
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If mbInitializing Then Exit Sub

            mbDirty = True

            goUserInterface.Opaqueness = hscControlOpaqueness.Value / 100
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the scroll value to PlaneOpaqueness by dividing by 100. For example, 80 gives 0.8.
    ''' </summary>
    Private Sub hscFloorOpaqueness_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hscFloorOpaqueness.ValueChanged
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If mbInitializing Then Exit Sub

            mbDirty = True

            goUserInterface.PlaneOpaqueness = hscFloorOpaqueness.Value / 100
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the floor opaqueness scroll bar while it is dragged.
    ''' </summary>
    Private Sub hscFloorOpaqueness_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hscFloorOpaqueness.Scroll
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If mbInitializing Then Exit Sub

            mbDirty = True

            goUserInterface.PlaneOpaqueness = hscFloorOpaqueness.Value / 100
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the single scroll value into a gray ambient light by repeating one two-digit hex byte
    ''' for red, green and blue.
    ''' </summary>
    Private Sub hscAmbientLight_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hscAmbientLight.ValueChanged
        Dim sFilter As String
        sFilter = String.Empty

        Try

            ' Initialize sets this scroll bar's Value, and without this guard that would be stored
            ' back as a change.
            If mbInitializing Then Exit Sub

            Dim lLight As Integer
            Dim sHex As String

            ' Pads the hex form to two digits. For example, 10 gives "A", which is padded to "0A",
            ' while 64 gives "40" unchanged.
            sHex = CStr(TIIf(Len(Hex(hscAmbientLight.Value)) = 2, "", "0")) & Hex(hscAmbientLight.Value)
            ' Builds a VB hex literal with a zero high byte. For a value of 64 this is
            ' "&H00404040".
            sHex = "&H00" & sHex & sHex & sHex

            mbDirty = True
            ' CInt parses the "&H" literal. "&H00404040" becomes 4210752, the same value as
            ' RGB(64, 64, 64).
            lLight = CInt(sHex)
            ' Initialize reads only the low byte of this value back into the scroll bar, which
            ' works because all three bytes are equal.
            goUserInterface.D3DAmbientLight = lLight
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the ambient light scroll bar while it is dragged.
    ''' </summary>
    Private Sub hscAmbientLight_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hscAmbientLight.Scroll
        Dim sFilter As String
        sFilter = String.Empty

        Try

            If mbInitializing Then Exit Sub

            Dim lLight As Integer
            Dim sHex As String

            sHex = CStr(TIIf(Len(Hex(hscAmbientLight.Value)) = 2, "", "0")) & Hex(hscAmbientLight.Value)
            sHex = "&H00" & sHex & sHex & sHex

            mbDirty = True
            lLight = CInt(sHex)
            goUserInterface.D3DAmbientLight = lLight
            goUserInterface.Render()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Converts the floor color between the byte triple used by PlaneGetColor and PlaneSetColor and
    ''' a Color for the picker. It stores the result without rendering or rebuilding the world.
    ''' </summary>
    Private Sub cmdFloorColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFloorColor.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try


            Dim lRed As Byte
            Dim lGreen As Byte
            Dim lBlue As Byte
            Dim lRGB As Integer
            Dim sHex As String

            ' The components are passed in blue, green, red order. The same order is used when
            ' they are written back with PlaneSetColor.
            goUserInterface.PlaneGetColor(lBlue, lGreen, lRed)

            ' Packs the bytes as "&H00" + RR + GG + BB, each padded to two hex digits. For
            ' example, red 255, green 128 and blue 0 give "&H00FF8000".
            sHex = "&H00" & CStr(TIIf(Len(Hex(lRed)) = 2, "", "0")) & Hex(lRed) & CStr(TIIf(Len(Hex(lGreen)) = 2, "", "0")) & Hex(lGreen) & CStr(TIIf(Len(Hex(lBlue)) = 2, "", "0")) & Hex(lBlue)
            ' "&H00FF8000" parses to 16744448, an integer with red in the third byte and blue in
            ' the lowest byte.
            lRGB = CInt(sHex)

            Dim colorResult As System.Drawing.Color
            ' Converted with CUtility.ReverseColor in the same way as the transformation colors
            ' before it is shown in the picker.
            colorResult = color.FromArgb(CUtility.ReverseColor(lRGB))
            If PickColor(colorResult) Then

                mbDirty = True

                lblFloorColor.BackColor = colorResult

                ' Masking with &HFFFFFF removes the top byte, leaving only the three color bytes
                ' for the division below.
                lRGB = CUtility.ReverseColor(colorResult.ToArgb()) And &HFFFFFF

                ' The bytes are separated again by integer division and Mod. For 16744448
                ' (&HFF8000) this gives red 255, green 128 and blue 0, which reverses the packing
                ' above.
                lRed = (lRGB \ 65536) Mod 256
                lGreen = (lRGB \ 256) Mod 256
                lBlue = (lRGB \ 1) Mod 256

                ' Written back in the same blue, green, red order that was read.
                goUserInterface.PlaneSetColor( _
                lBlue, lGreen, lRed)

            End If

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick the text color used for group names.
    ''' </summary>
    Private Sub cmdTextColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTextColor.Click
        Dim sFilter As String
        sFilter = String.Empty

        Try

            Dim colorResult As System.Drawing.Color
            ' The alpha byte is masked off before conversion, and the picked color's alpha is
            ' discarded again below.
            colorResult = color.FromArgb(CUtility.ReverseColor(goUserInterface.TextColor And &HFFFFFF))
            If PickColor(colorResult) Then
                mbDirty = True

                lblTextColor.BackColor = colorResult
                ' OR with &HFF000000 forces the stored alpha byte to FF, whatever alpha the picker
                ' returned.
                goUserInterface.TextColor = CUtility.ReverseColor(colorResult.ToArgb()) Or &HFF000000
            End If

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the form modally. The call returns only after the form has closed, by which time the
    ''' preferences have been either saved or reloaded.
    ''' </summary>
    Public Sub Display()
        Dim sFilter As String
        sFilter = String.Empty

        Try

            Me.ShowDialog()

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sFilter)
            ' This is the only handler that passes False as the last LogError argument.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sFilter, False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the blink duration with the same two rules that txtNumBlinkSeconds_TextChanged
    ''' applies silently, but here each failure shows a message and blocks OK.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        ' Checking IsNumeric first guarantees that the CSng conversion below cannot fail on text.
        If Not IsNumeric(txtNumBlinkSeconds.Text) Then
            MsgBox(TL("The 'number of seconds to blink' needs to be a number!"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, TL("Invalid number"))
            Return False
        End If

        ' Zero is accepted. Only values below zero are rejected.
        If (CSng(txtNumBlinkSeconds.Text) < 0) Then
            MsgBox(TL("The 'number of seconds to blink' cannot be negative!"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, TL("Invalid value"))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Persists the current live state of both objects. The handlers have already applied every
    ''' change, so nothing is copied from the controls here.
    ''' </summary>
    Private Sub SaveSettings()
        ' Skips saving while Initialize is filling the controls, so a half-loaded form is never
        ' persisted.
        If mbInitializing Then Exit Sub
        goTransform.SaveUserPreferences()
        goUserInterface.SaveUserPreferences()
    End Sub

    ''' <summary>
    ''' Copies every live preference into the controls. It is run on Load and again after Reset.
    ''' </summary>
    Private Sub Initialize()
        ' Set before any control is touched, so that ValueChanged and TextChanged handlers raised
        ' by the assignments below return early.
        mbInitializing = True
        Try
            ' The custom colors of ColorDialog1 are kept in the application's INI file. They are
            ' loaded here, and PickColor saves them after each accepted pick.
            Dim oINI As New CIni(AppPath() & "\VisualTrader.otd", "INI")

            oINI.LoadColorDialogCustomColors(ColorDialog1)

            ' Disposed explicitly right after use because only the custom colors are needed from
            ' this file.
            oINI.Dispose()

            Dim lBodySaturation As Integer
            Dim lRoofSaturation As Integer

            lblUpColor.Text = ""
            lblMedianColor.Text = ""
            lblDownColor.Text = ""
            lblHighLightColor.Text = ""
            ' Stored colors are converted with CUtility.ReverseColor, and the alpha byte is then
            ' forced to FF so the color labels are always drawn opaque.
            lblUpColor.BackColor = System.Drawing.Color.FromArgb((CUtility.ReverseColor(goTransform.ColorUp)) Or &HFF000000)
            lblMedianColor.BackColor = System.Drawing.Color.FromArgb((CUtility.ReverseColor(goTransform.ColorMedian) Or &HFF000000))
            lblDownColor.BackColor = System.Drawing.Color.FromArgb((CUtility.ReverseColor(goTransform.ColorDown) Or &HFF000000))
            lblHighLightColor.BackColor = System.Drawing.Color.FromArgb((CUtility.ReverseColor(goTransform.ColorHighLight) Or &HFF000000))

            ' GetSaturation fills both locals, which are then shown on the two saturation scroll
            ' bars.
            goTransform.GetSaturation(lBodySaturation, lRoofSaturation)

            hscBodyColorMultiplier.Value = lBodySaturation
            hscRoofColorMultiplier.Value = lRoofSaturation
            lblFloorColor.Text = ""
            lblTextColor.Text = ""
            ' Fractions are multiplied by 100 for the scroll bars. For example, 0.45 becomes 45.
            ' The opaqueness handlers divide by 100 on the way back.
            hscControlOpaqueness.Value = goUserInterface.ChartBookOpaqueness * 100
            hscFloorOpaqueness.Value = goUserInterface.PlaneOpaqueness * 100
            hscGroupOpaqueness.Value = goUserInterface.GroupOpaqueness * 100
            ' Only the low byte is used, which assumes the gray value built by
            ' hscAmbientLight_ValueChanged, where all three bytes are equal. For 4210752
            ' (&H404040) the scroll value is 64.
            hscAmbientLight.Value = (goUserInterface.D3DAmbientLight And &HFF)

            Dim lRed As Byte
            Dim lGreen As Byte
            Dim lBlue As Byte
            Dim lRGB As Integer
            Dim sHex As String

            ' Packed in the same way as in cmdFloorColor_Click, so the label shows the same value
            ' that the picker starts from.
            goUserInterface.PlaneGetColor(lBlue, lGreen, lRed)

            sHex = "&H00" & CStr(TIIf(Len(Hex(lRed)) = 2, "", "0")) & Hex(lRed) & CStr(TIIf(Len(Hex(lGreen)) = 2, "", "0")) & Hex(lGreen) & CStr(TIIf(Len(Hex(lBlue)) = 2, "", "0")) & Hex(lBlue)
            lRGB = CInt(sHex)

            ' The alpha byte is forced to FF after conversion, as for the other color labels.
            lblFloorColor.BackColor = System.Drawing.Color.FromArgb((CUtility.ReverseColor((lRGB))) Or &HFF000000)
            lblTextColor.BackColor = System.Drawing.Color.FromArgb((CUtility.ReverseColor((goUserInterface.TextColor))) Or &HFF000000)
            chkGroupNames.Checked = goUserInterface.TextVisible
            chkDisplayTooltips.Checked = goUserInterface.DisplayTooltips
            chkDisplaySymbolInfo.Checked = goUserInterface.MouseInfoEnabled
            chkShowGrid.Checked = goUserInterface.DisplayWorldGrid
            ' Inverted to match the caption "Disable auto-sort", as in
            ' chkAutoSortPlateCylinders_Click.
            chkAutoSortPlateCylinders.Checked = Not goUserInterface.AutoSortPlateCylinders
            chkDisplayNewSignals.Checked = goUserInterface.DisplayNewSignals
            chkDisplayReinforcedSignals.Checked = goUserInterface.DisplayReinforcedSignals
            chkDisplayInTradeSignals.Checked = goUserInterface.DisplayInTradeSignals
            chkDisplayExitSignals.Checked = goUserInterface.DisplayExitSignals
            ' Assigning Text raises TextChanged, which returns early because mbInitializing is
            ' still True.
            txtNumBlinkSeconds.Text = goUserInterface.NumBlinkSeconds.ToString()

            ' A freshly loaded form has no pending changes, so closing it right away does not
            ' prompt. cmdReset_Click sets this back to True after calling Initialize.
            mbDirty = False

        Finally
            ' Reset in Finally so that a failure part-way through still leaves the handlers
            ' active.
            mbInitializing = False
        End Try
    End Sub

    ''' <summary>
    ''' Shows ColorDialog1 starting from oColor. It returns True and updates oColor through ByRef
    ''' only when the user presses OK, and otherwise leaves oColor unchanged.
    ''' </summary>
    Private Function PickColor(ByRef oColor As System.Drawing.Color) As Boolean
        Dim oINI As CIni

        ColorDialog1.Color = oColor

        ' Custom colors are saved only on OK, so custom colors edited in a cancelled dialog are
        ' not written to the file.
        If ColorDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            oColor = ColorDialog1.Color

            oINI = New CIni(AppPath() & "\VisualTrader.otd", "Ini")
            oINI.SaveColorDialogCustomColors(ColorDialog1)
            oINI.Dispose()

            Return True
        End If

        Return False
    End Function

    Private Sub UpdateTranslateColors()
        Dim alColors() As Integer

        ' CalculateContinuousColorBar fills alColors through its argument. The array is then
        ' handed to goUserInterface, where the world rebuild picks it up.
        goTransform.CalculateContinuousColorBar(True, alColors)
        goUserInterface.SetTranslateColors(alColors)
    End Sub

    ''' <summary>
    ''' Replaces every caption and tooltip with its TL translation. The "&amp;" in a caption marks
    ''' the access-key letter.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Map Properties")

        '*** BUTTONS
        cmdOK.Text = TL("&OK")
        ' Each button caption has an access key: C for Cancel and R for Reset.
        cmdCancel.Text = TL("&Cancel")
        cmdReset.Text = TL("&Reset")

        ' Tooltips are assigned through the form's single ToolTip1 component.
        ToolTip1.SetToolTip(cmdOK, TL("Accept all the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel all changes."))
        ToolTip1.SetToolTip(cmdReset, TL("Restore all settings to default values."))

        ' Captions for the transformation color group, whose labels show the colors picked in the
        ' cmd*Color handlers.
        fraTransformColors.Text = TL("Transformation Colors:")
        lblUp.Text = TL("Up Color:")
        lblMedian.Text = TL("Median Color:")
        lblDown.Text = TL("Down Color:")
        lblHighlight.Text = TL("HighLight Color:")
        lblBodySaturation.Text = TL("Body Saturation:")
        lblRoofSaturation.Text = TL("Roof Saturation:")
        ToolTip1.SetToolTip(cmdUpColor, TL("Modifies the color indicating 'up'."))
        ToolTip1.SetToolTip(cmdMedianColor, TL("Modifies the color indicating 'neutral'."))
        ToolTip1.SetToolTip(cmdDownColor, TL("Modifies the color indicating 'down'."))
        ToolTip1.SetToolTip(cmdHighlightColor, TL("Modifies the highlight color."))

        fraColorSettings.Text = TL("Color Settings")
        lblControlOpaqueness.Text = TL("Control Opaqueness:")
        lblFloorOpaqueness.Text = TL("Floor Opaqueness:")
        lblGroupOpaqueness.Text = TL("Group Opaqueness:")
        lblAmbientLight.Text = TL("Ambient Light:")
        lblFloor.Text = TL("Floor Color:")
        lblText.Text = TL("Text Color:")
        ToolTip1.SetToolTip(cmdFloorColor, TL("Modifies the floor color."))
        ToolTip1.SetToolTip(cmdTextColor, TL("Modifies the text color, used to display group names."))


        ' Captions for the display check boxes, each with its own access-key letter.
        fraDisplayOptions.Text = TL("Display Options")
        chkShowGrid.Text = TL("Display World &Grid.")
        chkGroupNames.Text = TL("Display Group &Names in the world.")
        chkDisplaySymbolInfo.Text = TL("Display &Symbol information on mouse over.")
        chkDisplayTooltips.Text = TL("Display &Tooltips.")
        ' The caption says "Disable", which is why the box's checked state is the inverse of
        ' AutoSortPlateCylinders.
        chkAutoSortPlateCylinders.Text = TL("Disable &auto-sort of plate cylinders.")
        ToolTip1.SetToolTip(chkGroupNames, TL("Display group names in the world, or not."))
        ToolTip1.SetToolTip(chkDisplayTooltips, TL("Display tooltips, or not."))
        ToolTip1.SetToolTip(chkDisplaySymbolInfo, TL("Display symbol information when the mouse hoovers over a cylinder."))
        ToolTip1.SetToolTip(chkShowGrid, TL("Display a grid in the world, or not."))
        ToolTip1.SetToolTip(chkAutoSortPlateCylinders, TL("Disabling this option will turn off the automatic sorting of the cylinders on all the plates within the map."))


        ' Captions for the signal check boxes and the blink-duration text box.
        fraSignalOptions.Text = TL("Signal Options")
        chkDisplayNewSignals.Text = TL("Display New &Long/Short signals.")
        chkDisplayReinforcedSignals.Text = TL("Display Rein&forced signals.")
        chkDisplayInTradeSignals.Text = TL("Display &InTrade signals.")
        chkDisplayExitSignals.Text = TL("Display &Exit signals.")
        ToolTip1.SetToolTip(chkDisplayNewSignals, TL("Display Long/Short signals in the world, or not."))
        ToolTip1.SetToolTip(chkDisplayReinforcedSignals, TL("Display Reinforced signals in the world, or not."))
        ToolTip1.SetToolTip(chkDisplayInTradeSignals, TL("Display In Trade signals in the world, or not."))
        ToolTip1.SetToolTip(chkDisplayExitSignals, TL("Display Exit signals in the world, or not."))
        ' The tooltip describes the value that txtNumBlinkSeconds_TextChanged stores in
        ' NumBlinkSeconds.
        ToolTip1.SetToolTip(txtNumBlinkSeconds, TL("Enter for how many seconds new long/short signals blink in the world."))

    End Sub
End Class
