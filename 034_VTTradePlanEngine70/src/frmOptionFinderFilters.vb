' Edits minimum and maximum search limits for the option finder in text boxes that mirror fields
' of a COptionFinderSettings object. SetValues fills the boxes from the settings and GetValues
' writes them back. An empty box stands for no limit: a maximum equal to the type's MaxValue, or a
' minimum equal to its MinValue, shows as blank, and a blank box turns back into that extreme.
' Save and the Enter key both run ValidateInput and close with DialogResult.OK only when every
' filled box parses. Each handler catches through FilterNativeException and logs native exception
' detail.
Imports System.Runtime.InteropServices
Imports VTBase70

Public Class frmOptionFinderFilters

    Private Const MAX_PROFIT_LOSS As Integer = 10000
    Private Const TIME_WIDTH_MAX As Integer = 500

    ''' <summary>
    ''' Closes with OK only after ValidateInput passes. On failure the form stays open and shows the
    ''' one translated message that ValidateInput set, so the user can correct that field.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        Dim sMsg As String = String.Empty
        Dim sError As String

        Try
            If ValidateInput(sError) = True Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()

            Else
                'otherwise let user fix the entry error
                MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Finder Filter Validation"))
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            ' The When filter runs FilterNativeException before the stack unwinds, while the
            ' native exception pointers can still be read; exceptions for which it returns False
            ' are not caught here. The text it leaves in sMsg is appended to the managed stack
            ' trace in the log.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE " & "EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Dim sMsg As String = String.Empty

        Try
            ' Cancel skips validation, so invalid text never blocks leaving the dialog.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE " & "EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)
        End Try
    End Sub

    Private Sub frmOptionFinderFilters_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim sMsg As String = String.Empty
        Dim sError As String

        Try
            ' Enter takes the same validate-then-close path as cmdSave_Click; other keys are
            ' ignored.
            If e.KeyCode = Keys.Return Then
                If ValidateInput(sError) = True Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                Else
                    'otherwise let user fix the entry error
                    MsgBox(TL(sError), MsgBoxStyle.Information, TL("Option Finder Filter Validation"))
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE " & "EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Translates the form based on the current language.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        'form caption
        Me.Text = TL("Option Finder Filters")

        Me.fraSearchFilters.Text = TL("Search Filters")

        'command buttons
        Me.cmdCancel.Text = TL("&Cancel")
        Me.cmdSave.Text = TL("&Save")

        Me.ttMain.SetToolTip(Me.cmdCancel, TL("Cancel the changes made to Option Finder Filters."))
        ttMain.SetToolTip(Me.cmdSave, TL("Save changes made to Option Finder Filters."))

    End Sub

    ''' <summary>
    ''' Each maximum goes through the converter with bMax True and each minimum with bMax False, so
    ''' only the extreme at the open end of its own range shows as blank. Margin uses the Double
    ''' converter and the other four filters use Single.
    ''' </summary>
    Friend Sub SetValues(ByVal oSettings As COptionFinderSettings)

        txtBASpreadMax.Text = FilterSingleString(oSettings.BidAskSpreadMax, True)
        txtBASpreadMin.Text = FilterSingleString(oSettings.BidAskSpreadMin, False)

        txtIVMax.Text = FilterSingleString(oSettings.IVMax, True)
        txtIVMin.Text = FilterSingleString(oSettings.IVMin, False)

        txtMarginMax.Text = FilterDoubleString(oSettings.MarginMax, True)
        txtMarginMin.Text = FilterDoubleString(oSettings.MarginMin, False)

        txtPriceMax.Text = FilterSingleString(oSettings.PriceMax, True)
        txtPriceMin.Text = FilterSingleString(oSettings.PriceMin, False)

        txtVolumeMax.Text = FilterSingleString(oSettings.VolumeMax, True)
        txtVolumeMin.Text = FilterSingleString(oSettings.VolumeMin, False)
    End Sub

    ''' <summary>
    ''' Inverse of SetValues: a blank maximum becomes MaxValue and a blank minimum becomes MinValue,
    ''' so a filter left blank round-trips unchanged. Filled text is converted with CType, which
    ''' throws on text that does not parse; the closing paths run ValidateInput first for that
    ''' reason.
    ''' </summary>
    Friend Sub GetValues(ByVal oSettings As COptionFinderSettings)

        oSettings.BidAskSpreadMax = FilterSingle(txtBASpreadMax.Text, True)
        oSettings.BidAskSpreadMin = FilterSingle(txtBASpreadMin.Text, False)

        oSettings.IVMax = FilterSingle(txtIVMax.Text, True)
        oSettings.IVMin = FilterSingle(txtIVMin.Text, False)

        oSettings.MarginMax = FilterDouble(txtMarginMax.Text, True)
        oSettings.MarginMin = FilterDouble(txtMarginMin.Text, False)

        oSettings.PriceMax = FilterSingle(txtPriceMax.Text, True)
        oSettings.PriceMin = FilterSingle(txtPriceMin.Text, False)

        oSettings.VolumeMax = FilterSingle(txtVolumeMax.Text, True)
        oSettings.VolumeMin = FilterSingle(txtVolumeMin.Text, False)

    End Sub

    ''' <summary>
    ''' Example: Double.MaxValue with bMax True returns an empty string, but the same value with
    ''' bMax False is printed in full, because for a minimum only MinValue counts as no limit.
    ''' </summary>
    Private Function FilterDoubleString(ByVal dValue As Double, ByVal bMax As Boolean) As String

        If bMax = True AndAlso dValue.CompareTo(Double.MaxValue) = 0 Then
            Return String.Empty
        ElseIf bMax = False AndAlso dValue.CompareTo(Double.MinValue) = 0 Then
            Return String.Empty
        End If

        Return dValue.ToString()

    End Function

    Private Function FilterSingleString(ByVal fValue As Single, ByVal bMax As Boolean) As String

        If bMax = True AndAlso fValue.CompareTo(Single.MaxValue) = 0 Then
            Return String.Empty
        ElseIf bMax = False AndAlso fValue.CompareTo(Single.MinValue) = 0 Then
            Return String.Empty
        End If

        Return fValue.ToString()

    End Function

    Private Function FilterDouble(ByVal sString As String, ByVal bMax As Boolean) As Double

        ' A Nothing string also goes to CType rather than to the sentinel, so only a zero-length
        ' string means no limit.
        If sString Is Nothing OrElse sString.Length > 0 Then
            Return CType(sString, Double)
        End If

        ' A blank maximum becomes the largest Double and a blank minimum the most negative one, so
        ' every value falls inside an unset bound.
        If bMax = True Then
            Return Double.MaxValue
        Else
            Return Double.MinValue
        End If

    End Function

    ''' <summary>
    ''' Same rules as FilterDouble at Single precision; for example, an empty txtPriceMin gives
    ''' Single.MinValue, about -3.4E+38.
    ''' </summary>
    Private Function FilterSingle(ByVal sString As String, ByVal bMax As Boolean) As Single

        If sString Is Nothing OrElse sString.Length > 0 Then
            Return CType(sString, Single)
        End If

        If bMax = True Then
            Return Single.MaxValue
        Else
            Return Single.MinValue
        End If
    End Function

    ''' <summary>
    ''' Checks the boxes in a fixed order (bid/ask spread, IV, margin, price, volume, each maximum
    ''' before its minimum). It returns False at the first box that is filled but does not parse, so
    ''' sError names only that field. Empty boxes pass because they mean no limit, and only
    ''' parseability is tested.
    ''' </summary>
    Private Function ValidateInput(ByRef sError As String) As Boolean

        Dim dVal As Double
        Dim fVal As Single

        'bidask spread
        If txtBASpreadMax.Text.Length > 0 Then
            If Single.TryParse(txtBASpreadMax.Text, fVal) = False Then
                sError = TL("The Bid\Ask Spread Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If
        If txtBASpreadMin.Text.Length > 0 Then
            If Single.TryParse(txtBASpreadMin.Text, fVal) = False Then
                sError = TL("The Bid\Ask Spread Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        'vol
        If txtIVMax.Text.Length > 0 Then
            If Single.TryParse(txtIVMax.Text, fVal) = False Then
                sError = TL("The Implied Volitility Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If
        If txtIVMin.Text.Length > 0 Then
            If Single.TryParse(txtIVMin.Text, fVal) = False Then
                sError = TL("The Implied Volitility Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        'margin
        If txtMarginMax.Text.Length > 0 Then
            ' Margin is tested as Double to match the Double that FilterDouble produces.
            If Double.TryParse(txtMarginMax.Text, dVal) = False Then
                sError = TL("The Margin Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If
        If txtMarginMin.Text.Length > 0 Then
            If Double.TryParse(txtMarginMin.Text, dVal) = False Then
                sError = TL("The Margin Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        'price
        If txtPriceMax.Text.Length > 0 Then
            If Single.TryParse(txtPriceMax.Text, fVal) = False Then
                sError = TL("The Price Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If
        If txtPriceMin.Text.Length > 0 Then
            If Single.TryParse(txtPriceMin.Text, fVal) = False Then
                sError = TL("The Price Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        'volume
        Dim iVal As Integer
        If txtVolumeMax.Text.Length > 0 Then
            ' Volume must parse as an Integer even though GetValues stores it as Single, so
            ' entries such as 1.5, or numbers beyond Integer range, are rejected here.
            If Integer.TryParse(txtVolumeMax.Text, iVal) = False Then
                sError = TL("The Volume Maximum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If
        If txtVolumeMin.Text.Length > 0 Then
            If Integer.TryParse(txtVolumeMin.Text, iVal) = False Then
                sError = TL("The Volume Minimum Value is incorrect.  Please re-enter.")
                Return False
            End If
        End If

        ' Reached only when every filled box parsed; sError is left unchanged in that case.
        Return True
    End Function

End Class
