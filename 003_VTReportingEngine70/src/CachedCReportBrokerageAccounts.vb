Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modOTError
<System.Drawing.ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> Public Class CachedCReportBrokerageAccounts
    Inherits System.ComponentModel.Component

    Implements CrystalDecisions.ReportSource.ICachedReport

    ''' <summary>
    ''' Always True. Values written through the setter are discarded, as with the other
    ''' ICachedReport properties here. If the getter fails, it logs at INFORMATIONAL level and
    ''' returns False.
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

            ' Uses the Crystal Reports default timeout. Assigned values are ignored.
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
    ''' Builds a new CReportBrokerageAccounts on every call. If the exception filter accepts an
    ''' error, it is logged and the function returns Nothing, so callers must allow for a null
    ''' report. Errors the filter rejects propagate to the caller.
    ''' </summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument _
    Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport

        Dim nativeInfo As String = String.Empty
        Try
            Dim rptDoc As CReportBrokerageAccounts

            rptDoc = New CReportBrokerageAccounts

            ' Gives the report this component's Site so both resolve services through the same
            ' container.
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
