' Declares the trade plan editor's text editor field, event delegates and selection enum, and
' applies a VBA script typed in the editor to the selected trade condition. The script is compiled
' against the current step and condition before it is stored, so a failed compile leaves the
' condition's rule unchanged.
Imports VTBase70
Imports VTBrokerageUtility70

Imports Editor

Partial Public Class ctlTradePlanEditor
    Inherits ctlBase

#Region "Member Variables"

    Private WithEvents moTextEditorControl As Editor.TextEditorControl

#End Region ' Member Variables

#Region " Events "

    Public Delegate Sub OnCreateStopEventHandler(ByRef oStop As CStopBase, ByVal sName As String)

    Public Delegate Sub OnRefreshChartEventHandler()

#End Region

#Region "Support Classes and Constants "

    Friend Enum enuTradePlanSelection
        enuNone = 0
        enuTradeStep = 1
        enuTradeCondition = 2
    End Enum

#End Region


    Friend ReadOnly Property OrderSupport() As IOrderSupport
        Get
            Return moOrderSupport
        End Get
    End Property

#Region "VBA Functionality"

    Private Sub ApplyVBA()

        Dim iStep As Integer
        Dim iCondition As Integer
        Dim bStepIsSelected As Boolean

        ' GetCurrentSelections fills the step and condition indexes by reference; both are used
        ' for compiling and for finding the condition to update.
        Call GetCurrentSelections(iStep, iCondition, bStepIsSelected)

        Dim oCondition As ITradeCondition
        Dim sError As String
        ' Trimming keeps surrounding whitespace out of both the compile and the stored rule.
        Dim sScript As String = moTextEditorControl.Text.Trim

        ' On failure the returned sError text replaces %1 in the translated message, and nothing
        ' is stored.
        If Not CVBAUtils.CompileScript(iStep, iCondition, sScript, sError) Then
            MsgBox(TL("A compiler error was encountered with your VBA Script: '%1'", sError), MsgBoxStyle.Information, TL("VBA Compiler Error"))
        Else
            ' The same indexes used for compiling select the condition, so the stored rule matches
            ' its compiled context.
            oCondition = moTradePlan.Steps.Item(iStep).Conditions.Item(iCondition)
            oCondition.VBARule = sScript
            ' Reflect new script in UI.
            mdvStopOptions(0)("VBARule") = oCondition.VBARule
        End If

    End Sub

#End Region


End Class
