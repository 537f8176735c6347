' Defines a Crystal Reports document for a brokerage closed-positions report, whose rows are
' supplied by the caller. The constructor registers five parameter fields in a fixed order and
' adds an ExitDate sort. The typed Parameter_* accessors then read those parameters back by
' position, so the order of registration and the indices must stay in step. The resource-name
' properties tell the engine which embedded .rpt to load, and Section1 to Section5 expose the
' layout sections by index. Every getter shares one error pattern: a filtered Try that logs native
' details and leaves the return value at its default.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modOTError
''' <summary>
''' Instances are built by CachedCReportBrokerageClosedPositions.CreateReport, which also copies its
''' Site onto the new report.
''' </summary>
Public Class CReportBrokerageClosedPositions
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' The .rpt layout is missing: the report's parameters and its sort field are named here; its
    ''' other fields come with the rows the caller sets (SetDataSource).
    ''' </summary>
    Public Sub New()
        ' The base constructor must run first, because DataDefinition and Database belong to the
        ' base ReportClass and are used on the next lines.
        MyBase.New()
        ' The order of these Add calls fixes the indices 0 to 4 read by Parameter_REPORT_TITLE
        ' through Parameter_End_Date. For example, inserting a new parameter before Begin_Date
        ' would shift Begin_Date to index 4, and Parameter_Begin_Date would then return End_Date.
        DataDefinition.ParameterFields.Add("REPORT_TITLE")
        DataDefinition.ParameterFields.Add("Broker")
        DataDefinition.ParameterFields.Add("Account_Name")
        DataDefinition.ParameterFields.Add("Begin_Date")
        DataDefinition.ParameterFields.Add("End_Date")
        ' Creates an ExitDate field on the first table and sorts rows by it. This assumes
        ' Database.Tables has an entry at index 0 when the constructor runs.
        DataDefinition.SortFields.Add(Database.Tables(0).Fields.Add("ExitDate"))
    End Sub


    ''' <summary>
    ''' The setter discards its value, so assigning ResourceName has no effect and the getter always
    ''' yields the same bare file name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Dim nativeInfo As String = String.Empty
            ' The catch below runs only when FilterNativeException returns True; it fills
            ' nativeInfo by reference, and that text is appended to the stack trace passed to
            ' LogError. If the filter returns False, the exception propagates to the caller
            ' unlogged.
            Try
                ResourceName = "CReportBrokerageClosedPositions.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
        Set(ByVal value As String)
            ' Do nothing

        End Set
    End Property

    ''' <summary>
    ''' Always reports True; the setter ignores assignments. On the error path the getter would
    ''' return False, the Boolean default.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim nativeInfo As String = String.Empty
            Try
                NewGenerator = True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
        Set(ByVal value As Boolean)
            ' Do nothing

        End Set
    End Property

    ''' <summary>
    ''' Qualified form of ResourceName, prefixed with the assembly's namespace. Both names must
    ''' refer to the same .rpt file, so renaming the resource means changing both getters.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Dim nativeInfo As String = String.Empty
            Try
                FullResourceName = "VTReportingEngine70.CReportBrokerageClosedPositions.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
        Set(ByVal value As String)
            ' Do nothing

        End Set
    End Property

    ''' <summary>
    ''' Section1 to Section5 map to Sections indices 0 to 4. If the loaded layout has fewer
    ''' sections, the lookup throws, and a logged failure yields Nothing rather than an exception.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.BrowsableAttribute(False)> _
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Returns a reference into ReportDefinition.Sections, so changes made through it
                ' affect this report instance.
                Section1 = ReportDefinition.Sections(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.BrowsableAttribute(False)> _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 1, the second section of the loaded layout; the meaning of each section
                ' depends on the .rpt resource.
                Section2 = ReportDefinition.Sections(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 2; this depends on the section order in the layout, not on anything
                ' registered in the constructor.
                Section3 = ReportDefinition.Sections(2)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 3 of ReportDefinition.Sections.
                Section4 = ReportDefinition.Sections(3)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
    End Property

    <System.ComponentModel.BrowsableAttribute(False), _
     System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 4, the last one exposed here; a layout with exactly four sections makes
                ' this getter fail and return Nothing.
                Section5 = ReportDefinition.Sections(4)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.BrowsableAttribute(False)> _
    Public ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 0 matches the first Add in the constructor, REPORT_TITLE.
                Parameter_REPORT_TITLE = DataDefinition.ParameterFields(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.BrowsableAttribute(False)> _
    Public ReadOnly Property Parameter_Broker() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 1 matches the second registration, Broker.
                Parameter_Broker = DataDefinition.ParameterFields(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.BrowsableAttribute(False)> _
    Public ReadOnly Property Parameter_Account_Name() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 2 matches Account_Name, the third registration.
                Parameter_Account_Name = DataDefinition.ParameterFields(2)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.BrowsableAttribute(False)> _
    Public ReadOnly Property Parameter_Begin_Date() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 3 matches Begin_Date; it is read by position, not by name, so it relies on
                ' the constructor's Add order.
                Parameter_Begin_Date = DataDefinition.ParameterFields(3)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.BrowsableAttribute(False)> _
    Public ReadOnly Property Parameter_End_Date() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 4 matches End_Date, the fifth and last parameter added in the constructor.
                Parameter_End_Date = DataDefinition.ParameterFields(4)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try

        End Get
    End Property


End Class
