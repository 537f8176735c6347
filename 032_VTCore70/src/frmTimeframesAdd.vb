' Dialog for choosing one chart timeframe: daily, weekly or a minute compression, plus how many
' bars to load. On load, the minute option and its compression box are hidden unless real-time
' access is authorized. Choosing an option enables or disables the compression box. OK checks the
' input and closes with DialogResult.OK. GetTimeframe converts the text boxes without checking
' them, so it is only sound after OK has accepted the input.
Option Strict On
Option Explicit On
Public Class frmTimeframesAdd
	Inherits VTBase70.frmBase

#Region "Public Methods, Properties, Sub & Functions"
    ''' <summary>
    ''' Returns the choice through the ByRef arguments. Daily and weekly always give compression 1,
    ''' and so does the case where no option is checked, which returns enuPeriodInvalid. CInt on
    ''' txtBarsLoaded throws if the text is not numeric.
    ''' </summary>
    Friend Sub GetTimeframe(ByRef nPeriodicity As VTBase70.enuPeriodicity, ByRef nCompression As Short, ByRef nBarsLoaded As Integer)
        nBarsLoaded = CInt(txtBarsLoaded.Text)
        ' Select Case True runs the first Case whose condition is True, so the options are tested
        ' in the order daily, weekly, then minutes.
        Select Case True
            Case optDaily.Checked
                nPeriodicity = VTBase70.enuPeriodicity.enuPeriodDaily
                nCompression = 1
            Case optWeekly.Checked
                nPeriodicity = VTBase70.enuPeriodicity.enuPeriodWeekly
                nCompression = 1
            Case optMinutes.Checked
                nPeriodicity = VTBase70.enuPeriodicity.enuPeriodMinutes
                ' Only the minute timeframe takes its compression from the text box; for example,
                ' "15" gives nCompression = 15.
                nCompression = CShort(txtMinCompression.Text)
            Case Else
                nPeriodicity = VTBase70.enuPeriodicity.enuPeriodInvalid
                nCompression = 1
        End Select
    End Sub
#End Region

#Region "Event Handlers"
	Private Sub frmTimeframesAdd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim sNativeErrStack As String = String.Empty

		Try

			' When AuthorizedRT is False, both controls are hidden, so only daily or weekly can be
			' chosen.
			optMinutes.Visible = VTProcess70.goSecurity.AuthorizedRT
			txtMinCompression.Visible = VTProcess70.goSecurity.AuthorizedRT


		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrStack)
			' sNativeErrStack is passed to the exception filter and then added to the logged stack
			' trace under the native-exception heading.
			Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrStack, True)

		End Try
	End Sub
	Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		Dim sNativeErrStack As String = String.Empty

		Try
            ' If no option is checked, the dialog warns and stays open, with no DialogResult set.
            If (optDaily.Checked = False) And (optWeekly.Checked = False) And (optMinutes.Checked = False) Then
                MsgBox("Select a timeframe to add!", MsgBoxStyle.Exclamation, "Invalid timeframe")
                Exit Sub
            ElseIf optMinutes.Checked Then
                ' OrElse skips CInt when the text is not numeric. "abc" stops at IsNumeric, while
                ' "0" or "-5" fail the <= 0 test.
                If IsNumeric(txtMinCompression.Text) = False OrElse CInt(txtMinCompression.Text) <= 0 Then
                    MsgBox("Compression needs to be a positive number!", MsgBoxStyle.Exclamation, "Invalid compression")
                    Exit Sub
                End If

            End If

            ' Bars must be between 1 and 2000. For example, "2500" passes this test but is
            ' rejected by the next one.
            If IsNumeric(txtBarsLoaded.Text) = False OrElse CInt(txtBarsLoaded.Text) <= 0 Then
                MsgBox("Number of bars to be loaded needs to be a positive number!", MsgBoxStyle.Exclamation, "Invalid Number of bars to be loaded")
                Exit Sub
            End If

            If CInt(txtBarsLoaded.Text) > 2000 Then
                MsgBox("The max bars loaded is 2000", MsgBoxStyle.Exclamation, "Max Number of bars loaded")
                Exit Sub
            End If

            ' Setting DialogResult to OK lets the code that showed the dialog tell acceptance
            ' apart from cancel.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrStack)
			Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrStack, True)
		End Try
	End Sub
	''' <summary>
	''' One handler covers all three options, so every change in selection updates the compression
	''' box. It is enabled only while the minute option is checked.
	''' </summary>
	Private Sub optMinutes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optMinutes.CheckedChanged, optDaily.CheckedChanged, optWeekly.CheckedChanged
		Dim sNativeErrStack As String = String.Empty

		Try
            If optMinutes.Checked Then
                txtMinCompression.Enabled = True
            Else
                txtMinCompression.Enabled = False
            End If

		Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrStack, True)
		End Try
	End Sub
#End Region

    ''' <summary>
    ''' Replaces the captions and tooltips with the strings returned by TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = VTBase70.modLocalize.TL("Add Timeframe")
        Me.cmdOK.Text = VTBase70.modLocalize.TL("&OK")
        Me.cmdCancel.Text = VTBase70.modLocalize.TL("&Cancel")
        Me.optMinutes.Text = VTBase70.modLocalize.TL("Minutes")
        Me.optDaily.Text = VTBase70.modLocalize.TL("Daily")
        Me.optWeekly.Text = VTBase70.modLocalize.TL("Weekly")
        Me.lblCompression.Text = VTBase70.modLocalize.TL("Compression:")
        Me.lblBarsLoaded.Text = VTBase70.modLocalize.TL("Number of Bars To Be Loaded:")
        Me.ToolTip1.SetToolTip(Me.cmdOK, VTBase70.modLocalize.TL("Add the selected timeframe."))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, VTBase70.modLocalize.TL("Cancel adding a timeframe."))
        Me.ToolTip1.SetToolTip(Me.optMinutes, VTBase70.modLocalize.TL("Add a minute timeframe."))
        Me.ToolTip1.SetToolTip(Me.optDaily, VTBase70.modLocalize.TL("Add the daily timeframe."))
        Me.ToolTip1.SetToolTip(Me.optWeekly, VTBase70.modLocalize.TL("Add the weekyl timeframe."))
        Me.ToolTip1.SetToolTip(Me.txtMinCompression, VTBase70.modLocalize.TL("Enter the compression of minute bars (5, 15, etc)."))
        Me.ToolTip1.SetToolTip(Me.txtBarsLoaded, VTBase70.modLocalize.TL("Enter number of bars to be loaded"))
    End Sub
End Class
