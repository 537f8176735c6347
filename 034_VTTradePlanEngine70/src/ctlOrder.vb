Imports VTBase70
Imports VTUtility70
Imports VTBrokerageUtility70

''' <summary>
''' One order of a trade plan's condition in the plan editor: its leg and summary, with Edit,
''' which opens the order editor on it, and Remove, which asks the host to drop it.
''' </summary>
Public Class ctlOrder
    Inherits VTBase70.ctlBase

    ''' <summary>
    ''' Raised only after the order editor closes with OK and the labels have been refreshed, so a
    ''' handler that reads Order sees the edited order.
    ''' </summary>
    Friend Event OnOrderChanged(ByVal oSender As ctlOrder)
    ''' <summary>
    ''' Remove only raises this event; the order stays in its condition until a handler of this
    ''' event drops it.
    ''' </summary>
    Friend Event OnRemoveOrder(ByVal oSender As ctlOrder)

    Private moOrderSupport As IOrderSupport
    Private moDP As CNSDPBase
    Private mnTemplateTarget As ITradePlanTemplate.enuTemplateTarget
    Private mfInitialQuantity As Single
    Private mdEntryValue As Double
    ''' <summary>
    ''' Maps leg IDs to display names; it may be Nothing, and then every leg is shown by its
    ''' generated name.
    ''' </summary>
    Private mcolLegs As SortedList(Of Int32, String)
    Private mnStep As Int32
    Private moOrder As ITradePlanOrder

    Protected Overrides Sub TranslateForm()
        Me.cmdEdit.Text = TL("&Edit...")
        Me.cmdRemove.Text = TL("&Remove")
    End Sub

    ''' <summary>
    ''' fInitialQuantity and dEntryValue are the plan's, for the order's quantity and prices;
    ''' colLegs names the legs by ID. A locked order can be neither edited nor removed.
    ''' </summary>
    Friend Sub Initialize(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal nTemplateTarget As ITradePlanTemplate.enuTemplateTarget,
                          ByVal fInitialQuantity As Single, ByVal dEntryValue As Double, ByVal colLegs As SortedList(Of Int32, String), ByVal bLocked As Boolean)
        moOrderSupport = oOrderSupport
        moDP = oDP
        mnTemplateTarget = nTemplateTarget
        mfInitialQuantity = fInitialQuantity
        mdEntryValue = dEntryValue
        mcolLegs = colLegs
        ' Call this before SetValues, which reads the legs, the quantity and the data provider
        ' stored here; SetValues can disable these buttons again but never re-enables them.
        Me.cmdEdit.Enabled = Not bLocked
        Me.cmdRemove.Enabled = Not bLocked
    End Sub

    Friend Sub SetValues(ByVal nStep As Int32, ByVal oOrder As ITradePlanOrder)
        mnStep = nStep
        moOrder = oOrder

        ' A leg ID missing from the list, or no list at all, falls back to a "Leg" label built by
        ' LegIDToAlpha.
        If mcolLegs IsNot Nothing AndAlso mcolLegs.ContainsKey(oOrder.LegID) Then
            Me.lblLeg.Text = mcolLegs(oOrder.LegID)
        Else
            Me.lblLeg.Text = TL("Leg %1", CTradePlanUtils.LegIDToAlpha(oOrder.LegID))
        End If
        ' The summary is priced from the plan's initial quantity and the data provider's last
        ' record.
        Me.lblSummary.Text = oOrder.OrderSummary(False, mfInitialQuantity, moDP, CTradePlanUtils.GetLastRec(moDP), False)
        ' A submitted order keeps its settings.
        If oOrder.OrderSubmitted Then
            Me.cmdEdit.Enabled = False
            Me.cmdRemove.Enabled = False
        End If
    End Sub

    Friend ReadOnly Property Order() As ITradePlanOrder
        Get
            Return moOrder
        End Get
    End Property

    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim sCookie As String = String.Empty
        Try
            Dim oDlg As New frmOrderEditor

            ' The editor receives the same order support, data provider and template target as
            ' this control, so it edits under the same plan context.
            oDlg.Initialize(moOrderSupport, moDP, mnTemplateTarget)
            oDlg.SetValues(moOrder, mfInitialQuantity, mdEntryValue, False)
            If oDlg.ShowDialog(Me) = DialogResult.OK Then
                ' On OK the editor's values are written back, and SetValues reruns with the same
                ' step to refresh the labels before the host is told; Cancel changes nothing.
                oDlg.GetValues(mfInitialQuantity, moOrder)
                SetValues(mnStep, moOrder)
                RaiseEvent OnOrderChanged(Me)
            End If
            oDlg.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Dim sCookie As String = String.Empty
        Try
            RaiseEvent OnRemoveOrder(Me)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCookie)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCookie, True)
        End Try
    End Sub

End Class
