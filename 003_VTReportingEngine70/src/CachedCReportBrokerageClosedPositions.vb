Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modOTError

<System.Drawing.ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> Public Class CachedCReportBrokerageClosedPositions
    Inherits System.ComponentModel.Component

    Implements CrystalDecisions.ReportSource.ICachedReport

    ''' <summary>
    ''' Always True, and the setter ignores assignments. On an error the getter logs an
    ''' INFORMATIONAL message and falls back to the Boolean default, False.
    ''' </summary>
    Public Overridable Overloads Property IsCacheable() As Boolean _
    Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            On Error GoTo PROC_ERR

            IsCacheable = True

PROC_EXIT:
            Exit Property

PROC_ERR:
            ADDMESSAGE(Err.Number & ": " & Err.Description, INFORMATIONAL)
            Resume PROC_EXIT

        End Get
        Set(ByVal value As Boolean)
            ' Do nothing here...

        End Set
    End Property

    ' Deprecate this property so that CR can allocate Private Bytes dynamically
    Public Overridable Overloads Property ShareDBLogonInfo() As Boolean _
    Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            On Error GoTo PROC_ERR

            ' Fixed at False regardless of any value written.
            ShareDBLogonInfo = False

PROC_EXIT:
            Exit Property

PROC_ERR:
            ADDMESSAGE(Err.Number & ": " & Err.Description, INFORMATIONAL)
            Resume PROC_EXIT

        End Get
        Set(ByVal value As Boolean)
            ' Do nothing here...

        End Set
    End Property

    Public Overridable Overloads Property CacheTimeOut() As TimeSpan _
            Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            On Error GoTo PROC_ERR

            ' Crystal Reports default timeout. Values assigned through the setter are discarded.
            CacheTimeOut = CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT

PROC_EXIT:
            Exit Property

PROC_ERR:
            ADDMESSAGE(Err.Number & ": " & Err.Description, INFORMATIONAL)
            Resume PROC_EXIT

        End Get
        Set(ByVal value As TimeSpan)
            ' Do nothing here...

        End Set
    End Property

    ''' <summary>
    ''' Creates a new report on every call rather than reusing one. If the exception filter accepts
    ''' an error, it is logged and the function returns Nothing. Errors the filter rejects propagate
    ''' to the caller.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument _
    Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport

        Dim nativeInfo As String = String.Empty
        Try
            Dim rptDoc As CReportBrokerageClosedPositions

            rptDoc = New CReportBrokerageClosedPositions

            ' Shares this component's Site with the report so both sit in the same container.
            rptDoc.Site = Me.Site

            CreateReport = rptDoc

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' The request argument is not read, so every request receives the same Nothing key.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String _
    Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim nativeInfo As String = String.Empty
        Try
            Dim key As String
            key = Nothing

            ' The following is the default implmentation
            ' This implementation requires complete URL match -
            ' Modify this function if you need a more customized cache key to be
            ' generated such as based on a subset of the URL parameters or Session variables.
            ' Note if Nothing or String.Empty is returned, then caching is disabled for the current request.
            GetCustomizedCacheKey = key

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try

    End Function

End Class
