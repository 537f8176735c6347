Imports VTBase70.modLocalize
Imports VTBase70.modOTError

''' <summary>
''' Slider of the option finder's implied volatility change, from -50% to +100% in steps of 5%.
''' IVPercentChanged gives the change as a fraction (+10% is 0.1, the multiplier CTradeStats adds to
''' 1): while the slider is dragged with bFinal False, and once more with bFinal True when it is let
''' go or moved by the keyboard.
''' </summary>
Friend Class ctlVolatilitySlider

    Friend Event IVPercentChanged(ByVal fIVPercent As Single, ByVal bFinal As Boolean)

    ''' <summary>
    ''' Set while the slider is dragged with the mouse, so the value it is let go at is the final one.
    ''' </summary>
    Private mbDragging As Boolean

    ''' <summary>
    ''' Starts at no change for the series oDP.
    ''' </summary>
    Friend Sub Initialize(ByVal oDP As VTBase70.CNSDPBase, ByVal oOTUtility As VTBase70.IOTUtility)
        Me.trkIV.Value = 0
        Me.lblSymbol.Text = TL("Implied volatility of %1", oDP.Symbol)
        ShowValue()
    End Sub

    Friend ReadOnly Property IVPercent() As Single
        Get
            Return Me.trkIV.Value / 100.0!
        End Get
    End Property

    Private Sub ShowValue()
        Me.lblValue.Text = Format(Me.IVPercent, "+0%;-0%;0%")
    End Sub

    Private Sub trkIV_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkIV.Scroll
        Dim sNativeInfo As String = String.Empty
        Try
            ShowValue()
            RaiseEvent IVPercentChanged(Me.IVPercent, Not mbDragging)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Private Sub trkIV_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkIV.MouseDown
        mbDragging = True
    End Sub

    Private Sub trkIV_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkIV.MouseUp
        Dim sNativeInfo As String = String.Empty
        Try
            If mbDragging Then
                mbDragging = False
                RaiseEvent IVPercentChanged(Me.IVPercent, True)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
