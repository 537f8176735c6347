' Shows a dialog over a chart where the user picks a trade plan template and a quantity before
' submitting an order. The caller must call Initialize first: it fills the template list and
' quantity and stores the chart geometry, profile and data provider that Load and ValidateInput
' later read. Load reads the broker-stop option, centers the form on the stored chart rectangle
' and reparents it to the chart window. Template selection raises OnTemplateLoad and every close
' raises OnSessionClosed. After an OK result the caller reads the quantity and plan through
' GetValues.
Imports VTBase70
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports VTBrokerageUI70


Friend Class frmTradePlanSetupRemote
    Inherits VTBase70.frmBase

#Region "Declarations"
    ''' <summary>
    ''' Raised on each template selection change, always with bLong True and the profile stored by
    ''' Initialize.
    ''' </summary>
    Friend Event OnTemplateLoad(ByVal sTemplate As String, ByVal sProfile As String, ByVal bLong As Boolean)
    ''' <summary>
    ''' Raised from the Closing handler, so it fires for Cancel, Submit and any other way the form
    ''' closes.
    ''' </summary>
    Friend Event OnSessionClosed(ByVal bRequireBrokerStop As Boolean)

    ''' <summary>
    ''' Chart geometry copied in Initialize and used only by Load, so Initialize must run before the
    ''' form is shown.
    ''' </summary>
    Private mnActiveChartHandle As Integer
    Private mnActiveChartTop As Integer
    Private mnActiveChartLeft As Integer
    Private mnActiveChartWidth As Integer
    Private mnActiveChartHeight As Integer
    Private mbHookInstalled As Boolean
    Private msProfile As String
    Private moTradePlan As VTBase70.ITradePlan
    Private moDP As CNSDPBase
    Private mbRequireBrokerStop As Boolean

#End Region

#Region "Form Initialization and Closing"
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Order")
        Me.fraOrderSetup.Text = TL("Initial Order Settings")
        Me.lblTradePlan.Text = TL("Plan")
        Me.lblQuantity.Text = TL("Quantity:")
        Me.cmdSubmit.Text = TL("&Submit")
        Me.cmdCancel.Text = TL("&Cancel")
    End Sub

    Private Sub frmTradePlanSetupRemote_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sNFE As String = String.Empty
        Try
            Dim oIni As New VTUtility70.CIni(VTBrokerageUtility70.CDBUtils.BrokerageDBPath, VTBrokerageUtility70.CDBUtils.INITableName)
            ' Read once at load, so OnSessionClosed reports the value that was in effect when the
            ' dialog opened.
            mbRequireBrokerStop = oIni.LoadData("Brokerage Options", "RequireBrokerStopForIntegratedBrokerage", True)
            oIni.Dispose()

            'Position in the middle of the chart.
            Me.Location = New System.Drawing.Point(mnActiveChartLeft + mnActiveChartWidth \ 2 - Me.Width \ 2, mnActiveChartTop + mnActiveChartHeight \ 2 - Me.Height \ 2)
            ' Location above uses integer division: chart left 100, width 800, form width 300
            ' gives x = 100 + 400 - 150 = 350. The form is then parented to the chart window
            ' through its handle as an Int32.
            VTBrokerageUtility70.CFormUtils.SetParentWindow(mnActiveChartHandle, Me.Handle.ToInt32)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub frmTradePlanSetupRemote_Closing(ByVal eventSender As Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim sNFE As String = String.Empty
        Try
            RaiseEvent OnSessionClosed(mbRequireBrokerStop)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub lstTemplates_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles lstTemplates.SelectedIndexChanged
        Dim sNFE As String = String.Empty
        Try
            RaiseEvent OnTemplateLoad(Me.lstTemplates.Items.Item(lstTemplates.SelectedIndex), msProfile, True)
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub
#End Region

#Region "Control Events"

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim sNFE As String = String.Empty
        Try
            ' Closing here runs the Closing handler, so OnSessionClosed still fires on Cancel.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

    Private Sub cmdSubmit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSubmit.Click
        Dim sNFE As String = String.Empty
        Try
            ' On failure the form stays open and the error provider shows the message next to the
            ' quantity box.
            If ValidateInput() = True Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch exError As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNFE)
            LogError(exError, Err.Number, Err.Description, exError.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNFE, True)
        End Try
    End Sub

#End Region

#Region "Methods / Properties"

    ''' <summary>
    ''' Selecting a template below changes the list selection, which raises OnTemplateLoad during
    ''' this call, so event handlers should be attached before Initialize. With no named template,
    ''' the first item is selected.
    ''' </summary>
    Friend Sub Initialize(ByVal listTemplates As List(Of String), ByVal sSelectedTemplate As String, ByVal oTradePlan As VTBase70.ITradePlan, ByVal fInitialQuantity As Single, ByVal nActiveChartHandle As Integer, ByVal nActiveChartLeft As Integer, ByVal nActiveChartTop As Integer, ByVal nActiveChartWidth As Integer, ByVal nActiveChartHeight As Integer, ByVal sProfile As String, ByVal oDP As CNSDPBase)
        'Support multiple trade plans.
        moTradePlan = oTradePlan
        moDP = oDP
        msProfile = sProfile

        'Support multiple trade plans.
        If listTemplates IsNot Nothing AndAlso listTemplates.Count > 0 Then
            Dim sTemplate As String

            For Each sTemplate In listTemplates
                Me.lstTemplates.Items.Add(sTemplate)
            Next sTemplate

            If sSelectedTemplate IsNot Nothing AndAlso sSelectedTemplate.Length > 0 Then
                Me.lstTemplates.SelectedItem = sSelectedTemplate
            Else
                Me.lstTemplates.SelectedIndex = 0
            End If
        End If

        mnActiveChartHandle = nActiveChartHandle
        mnActiveChartTop = nActiveChartTop
        mnActiveChartLeft = nActiveChartLeft
        mnActiveChartWidth = nActiveChartWidth
        mnActiveChartHeight = nActiveChartHeight
        ' The initial quantity is written as text, and GetValues and ValidateInput parse it back
        ' from the box.
        Me.txtQuantity.Text = fInitialQuantity.ToString
        Me.epValidator.SetIconAlignment(txtQuantity, ErrorIconAlignment.MiddleRight)
    End Sub

    ''' <summary>
    ''' For spread plans whose symbol type is neither option nor forex, each of symbol, country,
    ''' exchange and type may match either leg on its own: a symbol matching leg 1 and an exchange
    ''' matching leg 2 still yields True. Every other case needs all four to equal the plan's
    ''' fields.
    ''' </summary>
    Friend Function SymbolMatch(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        'NOTE: This method is only required for Futures Options Template
        If nSymbolType <> enuSymbolType.enuSymbolTypeOption AndAlso nSymbolType <> enuSymbolType.enuSymbolTypeForex AndAlso moTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuSpreads Then
            ' Each comparison becomes -1 or 0 through CInt, the two legs are combined with a
            ' bitwise Or, and the next lines turn the result back into a Boolean with <> 0.
            SymbolMatch = (CInt((moDP.PairDP1.Symbol.CompareTo(sSymbol) = 0) Or (moDP.PairDP2.Symbol.CompareTo(sSymbol) = 0)))
            SymbolMatch = (CInt(SymbolMatch) <> 0) AndAlso ((CInt(moDP.PairDP1.Country.CompareTo(sCountry) = 0) Or (moDP.PairDP2.Country.CompareTo(sCountry) = 0)))
            SymbolMatch = (CInt(SymbolMatch) <> 0) AndAlso ((CInt(moDP.PairDP1.Exchange.CompareTo(sExchange) = 0) Or (moDP.PairDP2.Exchange.CompareTo(sExchange) = 0)))
            SymbolMatch = (CInt(SymbolMatch) <> 0) AndAlso ((CInt((moDP.PairDP1.SymbolType.CompareTo(nSymbolType)) = 0) Or (moDP.PairDP2.SymbolType.CompareTo(nSymbolType) = 0)))
        Else
            ' The non-short-circuit And means all four comparisons run even after one fails.
            SymbolMatch = moTradePlan.Symbol.CompareTo(sSymbol) = 0
            SymbolMatch = SymbolMatch And (moTradePlan.Country.CompareTo(sCountry) = 0)
            SymbolMatch = SymbolMatch And (CBool(moTradePlan.Exchange.CompareTo(sExchange) = 0))
            SymbolMatch = SymbolMatch And (moTradePlan.SymbolType.CompareTo(nSymbolType) = 0)
        End If
    End Function

    Friend Property TradePlan() As VTBase70.ITradePlan
        Get
            TradePlan = moTradePlan
        End Get
        Set(ByVal value As VTBase70.ITradePlan)
            moTradePlan = value
        End Set
    End Property
    ''' <summary>
    ''' When the text is not numeric, fQuantity keeps whatever value the caller passed in.
    ''' </summary>
    Friend Sub GetValues(ByRef fQuantity As Single, ByRef oTradePlan As VTBase70.ITradePlan)
        If IsNumeric(Me.txtQuantity.Text) Then fQuantity = CSng(Me.txtQuantity.Text)
        oTradePlan = moTradePlan
    End Sub

    Private Function ValidateInput() As Boolean

        ' OrElse stops CSng from running on non-numeric text. Zero and negative quantities are
        ' rejected.
        If Not IsNumeric(Me.txtQuantity.Text) OrElse CSng(Me.txtQuantity.Text) <= 0 Then
            epValidator.SetError(txtQuantity, TL("The given quantity is invalid.  Please re-enter."))
            Return False
        End If

        ' Options plans need a provider that supports options and a quantity that is a multiple of
        ' 100. For example, 250 Mod 100 = 50 is rejected and 300 is accepted; a fractional value
        ' such as 150.5 leaves 50.5 and is rejected too.
        If moTradePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuOptions Then
            If moDP.SupportsOptions = False Then
                'We can't "trade" options...
                epValidator.SetError(txtQuantity, TL("This options based trade plan cannot be placed on this symbol as it does not support options."))
                Return False
            ElseIf CSng(Me.txtQuantity.Text) Mod 100 <> 0 Then
                'We need to trade in lot sizes of 100 for options...
                epValidator.SetError(txtQuantity, TL("You must trade in lot sizes of (%1) to trade options.", 100S))
                Return False
            End If
        End If

        Return True
    End Function

#End Region

End Class
