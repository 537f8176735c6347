Imports VTBase70
Imports System.IO
Imports VTBrokerageUtility70


''' <summary>Each trade plan has a list of steps. Each step holds little more than its state and a list of conditions.
''' Each condition has a list of orders.
''' 
''' Essentially a trade step is a group of conditions.</summary>
Public Class CTradeStep
    Inherits MarshalByRefObject
    Implements VTBase70.ITradeStep

#Region "Members"
    Private mlistConditions As New List(Of VTBase70.ITradeCondition)
    Private mbStarted As Boolean
    Private mbCompleted As Boolean
    Private mdStartDate As Date
    Private mdCompletedDate As Date
#End Region

#Region "IBinaryFiler"
    ''' <summary>
    ''' Dates are written as OLE Automation doubles, so FromBinary must read the fields in exactly
    ''' this order: started, completed, start date, completed date, count, then each condition.
    ''' </summary>
    Private Sub ToBinary(ByVal oWriter As BinaryWriter) Implements ITradeStep.ToBinary
        oWriter.Write(mbStarted)
        oWriter.Write(mbCompleted)
        ' An unset Date (Ticks 0) converts to 0, which FromOADate turns back into 30 December
        ' 1899, not the default Date.
        oWriter.Write(mdStartDate.ToOADate)
        oWriter.Write(mdCompletedDate.ToOADate)

        ' Undefined conditions are skipped below, so they are not counted either.
        oWriter.Write(mlistConditions.FindAll(Function(oCondition) oCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined).Count)
        For Each oCondition As ITradeCondition In mlistConditions
            If oCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined Then
                'Skip these
            Else
                oCondition.ToBinary(oWriter)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Conditions read here are appended to the existing list rather than replacing it.
    ''' </summary>
    Private Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As VTBase70.IOTUtility) Implements ITradeStep.FromBinary
        mbStarted = oReader.ReadBoolean
        mbCompleted = oReader.ReadBoolean
        mdStartDate = Date.FromOADate(oReader.ReadDouble)
        mdCompletedDate = Date.FromOADate(oReader.ReadDouble)

        Dim nConditions As Int32 = oReader.ReadInt32
        Dim oCondition As ITradeCondition
        Dim nIndex As Integer
        For nIndex = 0 To nConditions - 1
            oCondition = New CTradeCondition
            oCondition.FromBinary(oReader, colStops, oOTUtility)
            mlistConditions.Add(oCondition)
        Next
    End Sub
#End Region

#Region "Methods"
    ''' <summary>Add condition to this step</summary>
    ''' <remarks>Note this class has no OTs added because conditions are streamed with their OT so no need for a master list 
    ''' of OT's to maintain</remarks>
    Private Sub AddCondition(ByVal oCondition As ITradeCondition) Implements ITradeStep.AddCondition
        mlistConditions.Add(oCondition)
    End Sub

    ''' <summary>Remove the specific condition from this step</summary>
    Private Sub RemoveCondition(ByVal oCondition As ITradeCondition) Implements ITradeStep.RemoveCondition
        mlistConditions.Remove(oCondition)
    End Sub

    ''' <summary>Remove condition by index</summary>
    Private Sub RemoveConditionByIndex(ByVal nIndex As Integer) Implements ITradeStep.RemoveConditionByIndex
        ' An out-of-range index is ignored silently. For example, with 3 conditions only indices 0
        ' to 2 remove anything.
        If nIndex < 0 Or nIndex > mlistConditions.Count - 1 Then Exit Sub

        mlistConditions.RemoveAt(nIndex)
    End Sub

    ''' <summary>Remove all conditions from step</summary>
    Private Sub RemoveAllConditions() Implements ITradeStep.RemoveAllConditions
        mlistConditions.Clear()
    End Sub

    ''' <summary>Does any condition in this trading step have all of its orders filled?</summary>
    Private Function HasFilledOrder() As Boolean Implements ITradeStep.HasFilledOrder
        For Each oCondition As ITradeCondition In mlistConditions
            ' Starts True, so a condition with no orders counts as fully filled.
            Dim bHasFilledOrder As Boolean = True
            For Each oTradeOrder As ITradePlanOrder In oCondition.Orders
                bHasFilledOrder = bHasFilledOrder And oTradeOrder.OrderFilled

                'No use going on, we know it's false
                If Not bHasFilledOrder Then
                    Exit For
                End If
            Next

            'If at least one condition is filled then return true, no need to cycle through other conditions
            If bHasFilledOrder Then
                Return bHasFilledOrder
            End If
        Next
    End Function

    ''' <summary>If at least one order is submitted then return true</summary>
    Private Function HasSubmittedOrder() As Boolean Implements ITradeStep.HasSubmittedOrder
        Dim bHasSubmittedOrder As Boolean

        For Each oCondition As ITradeCondition In mlistConditions
            For Each oTradeOrder As ITradePlanOrder In oCondition.Orders
                If oTradeOrder.OrderSubmitted Then
                    bHasSubmittedOrder = True
                    Exit For
                End If
            Next

            'If at least one order is submitted then return true, no need to cycle through other conditions
            If bHasSubmittedOrder Then
                Return bHasSubmittedOrder
            End If
        Next

        Return False
    End Function

    ''' <summary>Each trade step must have at least one condition</summary>
    Private Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bPaperBased As Boolean, ByVal bOmniPilot As Boolean, ByVal bRequireBrokerStop As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean Implements ITradeStep.Validate


        If mlistConditions Is Nothing OrElse mlistConditions.Count <= 0 Then
            sError = TL("Step (%1) has no conditions, you must have conditions in all steps.", nCurrentStep + 1)
            Return False
        Else
            Dim bValidCondition As Boolean
            Dim oCondition As ITradeCondition
            Dim bHasStopOrder As Boolean
            ' Never assigned here, so each condition is validated with an offset of 0.
            Dim nIndexOffset As Integer
            For Each oCondition In mlistConditions
                If Not oCondition.ValidateCondition(nCurrentStep, nIndexOffset, nTotalSteps, sError) Then
                    ' The first step (nCurrentStep 0) and paper-based plans skip the stop search,
                    ' and so does any condition after a stop has been found.
                    Return False
                ElseIf nCurrentStep > 0 AndAlso Not bPaperBased AndAlso Not bHasStopOrder Then
                    'Check all conditions of the step for a Stop Order, this is negated if Paper Based.
                    For Each oTradeOrder As ITradePlanOrder In oCondition.Orders
                        ' Only a BROKER-class order of a stop type counts; a stop kept by the plan
                        ' itself does not.
                        bHasStopOrder = oTradeOrder.OrderClass = IOrder.enuOrderClass.enuStockFuture AndAlso COrderUtils.IsStopOrder(oTradeOrder.OrderType)
                        If bHasStopOrder Then Exit For
                    Next
                Else
                    ' The Else branch also stops the loop, so once a stop is found or the step is
                    ' exempt, the remaining conditions are not validated.
                    bHasStopOrder = True
                    Exit For
                End If
            Next

            'Paper-based plans skip the broker stop check
            If Not bPaperBased Then
                ' OmniPilot runs never show a dialog; without a required stop they only log, once
                ' a day.
                If Not bHasStopOrder And bOmniPilot Then
                    'Not a strict requirement at this time.
                    If bRequireBrokerStop Then
                        sError = TL("Step (%1) does not have a broker stop.", nCurrentStep + 1)
                        Return False
                    Else
                        CLogUtils.LogIt(TL("%1, %2: Step (%3) does not have a broker stop!! Override requirement!", sSymbol, sExchange, nCurrentStep + 1), CLogUtils.enuLogFrequency.OnceADay)
                    End If
                ElseIf Not bHasStopOrder And Not bOmniPilot Then
                    If bRequireBrokerStop Then
                        sError = TL("Step (%1) does not have a broker stop!  Please add a level based (Stop Market, Limit, etc.) order to this step.", nCurrentStep + 1)
                        Return False
                    Else
                        ' This blocks on a modal Windows Forms dialog, so Validate must run on the
                        ' UI thread when the step is not paper-based or OmniPilot.
                        Dim nResult As MsgBoxResult = MsgBox(TL("Step (%1) does not have a broker stop! Are you sure you want to continue?", nCurrentStep + 1), MsgBoxStyle.YesNo, TL("No Broker Stop Found"))
                        If nResult = MsgBoxResult.No Then
                            Return False
                        Else
                            CLogUtils.LogIt(TL("%1, %2: Step (%3) does not have a broker stop!! User accepts to continue.", sSymbol, sExchange, nCurrentStep + 1), CLogUtils.enuLogFrequency.OnceADay)
                        End If
                    End If
                End If
            End If

            Return True
        End If
    End Function
#End Region

#Region "Helper Methods"
    Private Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As VTBase70.IOTUtility) As VTBase70.ITradeStep Implements ITradeStep.Clone
        Dim oTradeStep As VTBase70.ITradeStep = New CTradeStep
        oTradeStep.Started = mbStarted
        oTradeStep.Completed = mbCompleted
        oTradeStep.StartDate = mdStartDate
        oTradeStep.CompletedDate = mdCompletedDate

        For Each oCondition As ITradeCondition In mlistConditions
            ' Each condition clones itself against colStops and oOTUtility, so the copy does not
            ' share condition objects with this step.
            oTradeStep.AddCondition(oCondition.Clone(colStops, oOTUtility))
        Next

        Return oTradeStep
    End Function

    ''' <summary>Compare two trade steps, if same return zero</summary>
    Private Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertFormulae As Boolean) As Integer Implements ITradeStep.CompareTo
        ' The argument is compared against this instance, so a positive result means the other
        ' step is greater. A nonzero Integer converts to True in the If tests below.
        Dim nCompareTo As Integer = oTradeStep.Completed.CompareTo(mbCompleted)
        If nCompareTo Then Return nCompareTo
        nCompareTo = oTradeStep.CompletedDate.CompareTo(mdCompletedDate)
        If nCompareTo Then Return nCompareTo
        ' The condition counts are compared before the loop, so the per-index comparison below
        ' never runs past either list.
        nCompareTo = oTradeStep.NumConditions.CompareTo(Me.NumConditions)
        If nCompareTo Then Return nCompareTo
        nCompareTo = oTradeStep.StartDate.CompareTo(mdStartDate)
        If nCompareTo Then Return nCompareTo
        nCompareTo = oTradeStep.Started.CompareTo(mbStarted)
        If nCompareTo Then Return nCompareTo

        Dim nIndex As Integer
        For nIndex = 0 To oTradeStep.NumConditions - 1
            nCompareTo = oTradeStep.Conditions(nIndex).CompareTo(mlistConditions.Item(nIndex), bInvertFormulae)
            If nCompareTo Then Return nCompareTo
        Next

        Return nCompareTo
    End Function
#End Region

#Region "Properties"
    Private ReadOnly Property NumConditions() As Integer Implements ITradeStep.NumConditions
        Get
            Return mlistConditions.Count
        End Get
    End Property

    Private ReadOnly Property Conditions() As List(Of VTBase70.ITradeCondition) Implements ITradeStep.Conditions
        Get
            ' Returns the live list, so callers can change the step's conditions directly.
            Return mlistConditions
        End Get
    End Property

    ''' <summary>Returns the requested condition object by index</summary>
    Private ReadOnly Property Condition(ByVal nIndex As Integer) As ITradeCondition Implements ITradeStep.ConditionByIndex
        Get
            ' An index outside 0 to NumConditions - 1 throws, unlike RemoveConditionByIndex, which
            ' ignores it.
            Return mlistConditions.Item(nIndex)
        End Get
    End Property

    Private Property Started() As Boolean Implements ITradeStep.Started
        Get
            Return mbStarted
        End Get
        Set(ByVal Value As Boolean)
            mbStarted = Value
        End Set
    End Property

    Private Property Completed() As Boolean Implements ITradeStep.Completed
        Get
            Return mbCompleted
        End Get
        Set(ByVal Value As Boolean)
            mbCompleted = Value
        End Set
    End Property

    Private Property StartDate() As Date Implements ITradeStep.StartDate
        Get
            Return mdStartDate
        End Get
        Set(ByVal Value As Date)
            mdStartDate = Value
        End Set
    End Property

    Private Property CompletedDate() As Date Implements ITradeStep.CompletedDate
        Get
            Return mdCompletedDate
        End Get
        Set(ByVal Value As Date)
            mdCompletedDate = Value
        End Set
    End Property
#End Region
End Class
