Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

Public Class CReportBrokerageAccounts
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' The .rpt layout is missing: the report's parameters and its sort field are named here; its
    ''' other fields come with the rows the caller sets (SetDataSource).
    ''' </summary>
    Public Sub New()
        MyBase.New()
        DataDefinition.ParameterFields.Add("REPORT_TITLE")
        DataDefinition.ParameterFields.Add("Broker")
        DataDefinition.SortFields.Add(Database.Tables(0).Fields.Add("AccountName"))
    End Sub

	Public Overrides Property ResourceName() As String
		Get
			Dim sNativeStack As String = String.Empty
			Try
				ResourceName = "CReportBrokerageAccounts.rpt"
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
				Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal Value As String)
			
		End Set
	End Property
	Public Overrides Property NewGenerator() As Boolean
		Get
			Dim sNativeStack As String = String.Empty
			Try
				NewGenerator = True
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
				Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			
		End Set
	End Property
	Public Overrides Property FullResourceName() As String
		Get
			Dim sNativeStack As String = String.Empty
			Try
				FullResourceName = "VTReportingEngine70.CReportBrokerageAccounts.rpt"
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
				Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
		Set(ByVal Value As String)
			
		End Set
	End Property
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Section1 = ReportDefinition.Sections(0)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
				Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
	End Property
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Section2 = ReportDefinition.Sections(1)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
				Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
	End Property
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Section3 = ReportDefinition.Sections(2)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
				Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
	End Property
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Section4 = ReportDefinition.Sections(3)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
				Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
	End Property
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Section5 = ReportDefinition.Sections(4)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
				Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
	End Property
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> Public ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Parameter_REPORT_TITLE = DataDefinition.ParameterFields.Item(0)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
				Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
	End Property
	<System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), System.ComponentModel.Browsable(False)> Public ReadOnly Property Parameter_Broker() As CrystalDecisions.Shared.IParameterField
		Get
			Dim sNativeStack As String = String.Empty
			Try
				Parameter_Broker = DataDefinition.ParameterFields.Item(1)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
				Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
			End Try
		End Get
	End Property
End Class
