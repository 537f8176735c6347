Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' Text put into Jet SQL and row filters: quoted literals and dates in the US form.
''' </summary>
Public Module modDBUtils

    ''' <summary>
    ''' The one form of date and time written by DateFormatToUS and read by DateStringToUS. It is
    ''' the form Jet takes between # signs, e.g. #01/31/2008 16:00:00#.
    ''' </summary>
    Private Const US_DATE_FORMAT As String = "MM/dd/yyyy HH:mm:ss"

    ''' <summary>
    ''' sText made safe inside a '...' literal of Jet SQL or of a DataView row filter: each
    ''' single quote is doubled, so O'Neil becomes O''Neil. Nothing gives "".
    ''' </summary>
    Public Function SQLFixup(ByVal sText As String) As String
        Dim sNativeInfo As String = String.Empty

        Try
            If sText Is Nothing Then
                SQLFixup = String.Empty
            Else
                SQLFixup = sText.Replace("'", "''")
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' dDate written month first whatever the user's settings, e.g. "01/31/2008 16:00:00"; it goes
    ''' between # signs in Jet SQL and into files that DateStringToUS reads back.
    ''' </summary>
    Public Function DateFormatToUS(ByVal dDate As Date) As String
        Dim sNativeInfo As String = String.Empty

        Try
            DateFormatToUS = dDate.ToString(US_DATE_FORMAT, CultureInfo.InvariantCulture)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The date in sDate, read month first whatever the user's settings: the text DateFormatToUS
    ''' writes, or a US date with or without its time. Text that is no such date is logged and
    ''' gives the empty Date.
    ''' </summary>
    Public Function DateStringToUS(ByVal sDate As String) As Date
        Dim sNativeInfo As String = String.Empty
        Dim dDate As Date

        Try
            If Not Date.TryParseExact(sDate, US_DATE_FORMAT, CultureInfo.InvariantCulture, DateTimeStyles.None, dDate) Then
                dDate = Date.Parse(sDate, CultureInfo.InvariantCulture)
            End If
            DateStringToUS = dDate
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Module
