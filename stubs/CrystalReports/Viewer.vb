' A stand-in for Crystal Reports' Windows Forms viewer (CrystalDecisions.Windows.Forms), which cannot
' be had here: it shows the report's rows, in the report's order, in a plain DataGridView. The
' designers' display settings (group tree, drill-down, selection formulas) are kept and not used.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Namespace Windows.Forms

    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly moGrid As New DataGridView
        Private moReportSource As Object

        Public Sub New()
            moGrid.Dock = DockStyle.Fill
            moGrid.ReadOnly = True
            moGrid.AllowUserToAddRows = False
            Controls.Add(moGrid)
        End Sub

        ''' <summary>
        ''' The report shown (a report, or a table of rows); setting it shows the rows.
        ''' </summary>
        Public Property ReportSource() As Object
            Get
                Return moReportSource
            End Get
            Set(ByVal value As Object)
                moReportSource = value
                Dim oReport As CrystalReports.Engine.ReportDocument = TryCast(value, CrystalReports.Engine.ReportDocument)
                moGrid.DataSource = Nothing
                If oReport IsNot Nothing Then moGrid.DataSource = oReport.Rows
                If TypeOf value Is DataTable Then moGrid.DataSource = value
            End Set
        End Property

        Public Property EnableDrillDown As Boolean = True
        Public Property ActiveViewIndex As Integer
        Public Property DisplayGroupTree As Boolean
        Public Property DisplayBackgroundEdge As Boolean
        Public Property SelectionFormula As String = String.Empty
        Public Property ViewTimeSelectionFormula As String = String.Empty
        Public Property ShowGroupTreeButton As Boolean
        Public Property ShowRefreshButton As Boolean

    End Class

End Namespace
