' A stand-in for Crystal Reports' engine (CrystalDecisions.CrystalReports.Engine), which cannot be had
' here. A report holds its own fields and parameters (the typed report classes name them, as their
' .rpt layouts are missing), its rows in a DataTable the caller sets, and one or more sort fields;
' Refresh sorts the rows by them. Only the members the program calls are here.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data

Namespace CrystalReports.Engine

    ''' <summary>
    ''' A report: its sections, fields, parameters, sort fields and rows.
    ''' </summary>
    Public Class ReportDocument
        Inherits Component

        Private ReadOnly moReportDefinition As New ReportDefinition
        Private ReadOnly moDataDefinition As New DataDefinition
        Private ReadOnly moDatabase As New Database
        Private moRows As DataView

        Public ReadOnly Property ReportDefinition() As ReportDefinition
            Get
                Return moReportDefinition
            End Get
        End Property

        Public ReadOnly Property DataDefinition() As DataDefinition
            Get
                Return moDataDefinition
            End Get
        End Property

        Public ReadOnly Property Database() As Database
            Get
                Return moDatabase
            End Get
        End Property

        ''' <summary>
        ''' The report's parameters with their current values.
        ''' </summary>
        Public ReadOnly Property ParameterFields() As [Shared].ParameterFields
            Get
                Return moDataDefinition.ParameterFields.Fields
            End Get
        End Property

        ''' <summary>
        ''' The report's rows; the table's columns the report does not name yet become its fields.
        ''' </summary>
        Public Sub SetDataSource(ByVal oTable As DataTable)
            Dim oColumn As DataColumn

            For Each oColumn In oTable.Columns
                If Not moDatabase.Tables(0).Fields.Contains(oColumn.ColumnName) Then moDatabase.Tables(0).Fields.Add(oColumn.ColumnName)
            Next oColumn
            moRows = New DataView(oTable)
            Refresh()
        End Sub

        Public Sub SetParameterValue(ByVal sName As String, ByVal oValue As Object)
            moDataDefinition.ParameterFields.Fields.Find(sName).CurrentValues.Set(oValue)
        End Sub

        ''' <summary>
        ''' Sorts the rows again by the sort fields.
        ''' </summary>
        Public Overridable Sub Refresh()
            Dim sSort As String = String.Empty
            Dim oSortField As SortField

            If moRows Is Nothing Then Exit Sub
            For Each oSortField In moDataDefinition.SortFields
                If sSort.Length > 0 Then sSort &= ", "
                sSort &= "[" & oSortField.Field.Name & "]" & If(oSortField.SortDirection = [Shared].SortDirection.DescendingOrder, " DESC", " ASC")
            Next oSortField
            moRows.Sort = sSort
        End Sub

        ''' <summary>
        ''' The rows in report order, for the viewer; Nothing until a data source is set.
        ''' </summary>
        Public ReadOnly Property Rows() As DataView
            Get
                Return moRows
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A typed report: the base of the classes the report designer writes.
    ''' </summary>
    Public MustInherit Class ReportClass
        Inherits ReportDocument

        Public MustOverride Property ResourceName() As String
        Public MustOverride Property NewGenerator() As Boolean
        Public MustOverride Property FullResourceName() As String

    End Class

    Public Class Section
    End Class

    ''' <summary>
    ''' The layout's five sections: report header, page header, details, report footer, page footer.
    ''' </summary>
    Public Class ReportDefinition

        Private ReadOnly moSections As New List(Of Section) From {New Section, New Section, New Section, New Section, New Section}

        Public ReadOnly Property Sections(ByVal nIndex As Integer) As Section
            Get
                Return moSections(nIndex)
            End Get
        End Property

    End Class

    Public Class DataDefinition

        Private ReadOnly moParameterFields As New ParameterFieldDefinitions
        Private ReadOnly moSortFields As New SortFields

        Public ReadOnly Property ParameterFields() As ParameterFieldDefinitions
            Get
                Return moParameterFields
            End Get
        End Property

        Public ReadOnly Property SortFields() As SortFields
            Get
                Return moSortFields
            End Get
        End Property

    End Class

    Public Class ParameterFieldDefinitions

        Friend ReadOnly Fields As New [Shared].ParameterFields

        Default Public ReadOnly Property Item(ByVal nIndex As Integer) As [Shared].IParameterField
            Get
                Return Fields(nIndex)
            End Get
        End Property

        ''' <summary>
        ''' Defines a parameter of the report.
        ''' </summary>
        Public Sub Add(ByVal sName As String)
            Fields.Add(New [Shared].ParameterField With {.Name = sName})
        End Sub

    End Class

    Public Class FieldDefinition

        Private ReadOnly msName As String

        Friend Sub New(ByVal sName As String)
            msName = sName
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return msName
            End Get
        End Property

    End Class

    Public Class SortField

        Public Property Field As FieldDefinition
        Public Property SortDirection As [Shared].SortDirection

    End Class

    Public Class SortFields
        Inherits List(Of SortField)

        ''' <summary>
        ''' Defines a sort field of the report, ascending.
        ''' </summary>
        Public Overloads Sub Add(ByVal oField As FieldDefinition)
            MyBase.Add(New SortField With {.Field = oField, .SortDirection = [Shared].SortDirection.AscendingOrder})
        End Sub

    End Class

    Public Class Database

        Private ReadOnly moTables As New List(Of Table) From {New Table}

        Public ReadOnly Property Tables(ByVal nIndex As Integer) As Table
            Get
                Return moTables(nIndex)
            End Get
        End Property

    End Class

    Public Class Table

        Private ReadOnly moFields As New DatabaseFieldDefinitions

        Public ReadOnly Property Fields() As DatabaseFieldDefinitions
            Get
                Return moFields
            End Get
        End Property

    End Class

    Public Class DatabaseFieldDefinitions

        Private ReadOnly mcolFields As New Dictionary(Of String, FieldDefinition)(StringComparer.OrdinalIgnoreCase)

        Friend Function Contains(ByVal sName As String) As Boolean
            Return mcolFields.ContainsKey(sName)
        End Function

        Public ReadOnly Property Item(ByVal sName As String) As FieldDefinition
            Get
                Return mcolFields(sName)
            End Get
        End Property

        ''' <summary>
        ''' Defines a field of the table and returns it.
        ''' </summary>
        Public Function Add(ByVal sName As String) As FieldDefinition
            Dim oField As New FieldDefinition(sName)
            mcolFields(sName) = oField
            Return oField
        End Function

    End Class

End Namespace
