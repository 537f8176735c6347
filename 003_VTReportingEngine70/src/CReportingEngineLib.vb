Option Strict On
Option Explicit On 

Imports VTBase70
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' The reporting engine's entry points for the application core.
''' </summary>
Public Class CReportingEngineLib

    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)

        Dim sStackTrace As String = String.Empty

        Try
            ' Raises -1 when marked solved, else -2; Err.Number carries that value into the log.
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CReportingEngineLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When modOTError.FilterNativeException(GetExceptionPointers(), sStackTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a report in the report window (frmReport), whose sort list offers colSortFields.
    ''' </summary>
    Public Sub ShowReport(ByVal nReportType As enuReportTypes, ByVal oReport As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByVal sReportTitle As String, ByVal colSortFields As SortedList)
        Dim frm As New frmReport

        frm.Initialize(nReportType, oReport, sReportTitle, colSortFields)
        frm.Show()
    End Sub

End Class
