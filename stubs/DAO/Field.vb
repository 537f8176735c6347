' A stand-in for the DAO COM library (the Jet database engine) that hands on to SQLite through
' Mono.Data.Sqlite. Field is one column of a recordset's current row (or of its AddNew/Edit
' buffer); Fields is the recordset's list of them. A BLOB column's Value is a Byte array.
Option Strict On
Option Explicit On

Public Class Field

    Private ReadOnly moRecordset As Recordset
    Private ReadOnly mnIndex As Integer
    Private ReadOnly msName As String

    Friend Sub New(ByVal oRecordset As Recordset, ByVal nIndex As Integer, ByVal sName As String)
        moRecordset = oRecordset
        mnIndex = nIndex
        msName = sName
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    ''' <summary>
    ''' The field's value, DBNull for Null. It can be set between AddNew or Edit and Update;
    ''' Nothing sets Null.
    ''' </summary>
    Public Property Value() As Object
        Get
            Return moRecordset.GetValue(mnIndex)
        End Get
        Set(ByVal oValue As Object)
            moRecordset.SetValue(mnIndex, oValue)
        End Set
    End Property

End Class

Public Class Fields

    Private ReadOnly mcolFields As New List(Of Field)

    Friend Sub New(ByVal oRecordset As Recordset, ByVal colNames As List(Of String))
        For nIndex As Integer = 0 To colNames.Count - 1
            mcolFields.Add(New Field(oRecordset, nIndex, colNames(nIndex)))
        Next
    End Sub

    ''' <summary>
    ''' A field by name (without regard to case) or by number from 0.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vIndex As Object) As Field
        Get
            If TypeOf vIndex Is String Then
                Dim sName As String = CStr(vIndex).Trim("["c, "]"c)
                Dim oField As Field = mcolFields.Find(Function(oItem) String.Equals(oItem.Name, sName, StringComparison.OrdinalIgnoreCase))
                If oField Is Nothing Then
                    Throw New ArgumentException("Item not found in this collection: '" & sName & "'.")
                End If
                Return oField
            End If
            Return mcolFields(Convert.ToInt32(vIndex))
        End Get
    End Property

End Class
