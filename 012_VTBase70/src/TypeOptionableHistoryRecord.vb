' Holds one dated history record: a one-day interest rate and separate call and put parameter
' sets. Through IComparable, records sort by Date, and each one can be compared either with
' another record or with a bare Date.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Public Structure TypeOptionableHistoryRecord
    Implements IComparable


    Public [Date] As Date

    Public fInterestRate As Single    '1 day interest Rate.
    Public tParamsCalls As TypeIVParams
    Public tParamsPuts As TypeIVParams

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim sNativeInfo As String = String.Empty
        Try
            If TypeOf (obj) Is TypeOptionableHistoryRecord Then
                CompareTo = [Date].CompareTo(CType(obj, TypeOptionableHistoryRecord).[Date])
            Else
                ' Any argument that is not a record is cast to Date, so a search can pass a plain
                ' Date. If another type causes an exception that FilterNativeException accepts,
                ' the exception is logged and the function returns 0.
                CompareTo = [Date].CompareTo(DirectCast(obj, Date))
            End If
            Exit Function
        Catch exNative As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(exNative, Err.Number, Err.Description, exNative.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
End Structure
