Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

#Region "New Market Info Classes"

#Region "Implementations"

''' <summary>
''' Serializable lets the holder be serialized together with both lists. ComClass exposes the public
''' members to COM under fixed class and interface GUIDs, which registered clients depend on.
''' </summary>
<Serializable()> _
<ComClass("44DD98AF-E44F-4479-BC75-7938928D29FC", "B3BDCF8C-BE14-4F51-A569-0E52D48374A8")> _
Public Class CSFData

    Private mcolParam As SortedList
    Private mcolReportData As SortedList

    '************************************************************
    ' Returns the list holding the parameter data for a specifc
    ' report in the Seasonality Report Factory.
    '************************************************************
    Public Function GetParameterData() As SortedList

        Dim lsCommand As String = String.Empty

        ' Only exceptions accepted by the native filter are caught and logged; all others
        ' propagate to the caller. The filter runs before the stack unwinds, while the exception
        ' pointers are still valid.
        Try
            ' The caller gets the same list instance, so its edits change this holder's data. This
            ' is Nothing until SetParameterData is called, and also after a caught exception.
            GetParameterData = mcolParam
        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, lsCommand)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
                            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsCommand, False)
        End Try

    End Function

    '************************************************************
    ' Sets the list holding the parameter data for a specifc
    ' report in the Seasonality Report Factory.
    '************************************************************
    Public Sub SetParameterData(ByVal colParam As SortedList)

        Dim lsCommand As String = String.Empty

        Try
            ' The list is stored by reference, not copied, and passing Nothing clears the
            ' parameters.
            mcolParam = colParam
        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, lsCommand)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
                            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsCommand, False)
        End Try

    End Sub

    '************************************************************
    ' Returns the list holding the report data for a specifc
    ' report in the Seasonality Report Factory.
    '************************************************************
    Public Function GetReportData() As SortedList

        Dim lsCommand As String = String.Empty

        Try
            ' This is the stored instance, Nothing until SetReportData is called.
            GetReportData = mcolReportData
        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, lsCommand)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
                            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsCommand, False)
        End Try

    End Function

    '************************************************************
    ' Sets the list holding the report data for a specifc
    ' report in the Seasonality Report Factory.
    '************************************************************
    Public Sub SetReportData(ByVal colParam As SortedList)

        Dim lsCommand As String = String.Empty

        Try
            ' Stored by reference like the parameter list, so later edits by the caller show
            ' through.
            mcolReportData = colParam
        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, lsCommand)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
                            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsCommand, False)
        End Try

    End Sub

End Class

#End Region

#End Region
