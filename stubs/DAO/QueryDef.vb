' A stand-in for the DAO COM library (the Jet database engine) that hands on to SQLite through
' Mono.Data.Sqlite. A QueryDef is an action query whose PARAMETERS are given values through
' Parameters(name).Value before Execute; they are bound as SQLite parameters.
Option Strict On
Option Explicit On

Imports Mono.Data.Sqlite

Public Class QueryDef

    Private moDatabase As Database
    Private ReadOnly msName As String
    Private ReadOnly moQuery As CJetSql
    Private ReadOnly moParameters As Parameters

    Friend Sub New(ByVal oDatabase As Database, ByVal sName As String, ByVal sSQLText As String)
        moDatabase = oDatabase
        msName = sName
        moQuery = New CJetSql(sSQLText)
        moParameters = New Parameters(moQuery.ParameterNames)
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property Parameters() As Parameters
        Get
            Return moParameters
        End Get
    End Property

    ''' <summary>
    ''' Runs the query; a parameter given no value is Null.
    ''' </summary>
    Public Sub Execute(Optional ByVal vOptions As Object = Nothing)
        If moDatabase Is Nothing Then
            Throw New InvalidOperationException("Object invalid or no longer set: the query is closed.")
        End If
        Using oCommand As SqliteCommand = moDatabase.NewCommand(moQuery.Sql)
            For nIndex As Integer = 0 To moParameters.Count - 1
                AddParameter(oCommand, "@p" & nIndex, moParameters(nIndex).Value)
            Next
            oCommand.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Close()
        moDatabase = Nothing
    End Sub

End Class

Public Class Parameters

    Private ReadOnly mcolParameters As New List(Of Parameter)

    Friend Sub New(ByVal colNames As List(Of String))
        For Each sName As String In colNames
            mcolParameters.Add(New Parameter(sName))
        Next
    End Sub

    ''' <summary>
    ''' A parameter by its name in the PARAMETERS clause (without regard to case) or by number
    ''' from 0.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vIndex As Object) As Parameter
        Get
            If TypeOf vIndex Is String Then
                Dim sName As String = CStr(vIndex).Trim("["c, "]"c)
                Dim oParameter As Parameter = mcolParameters.Find(Function(oItem) String.Equals(oItem.Name, sName, StringComparison.OrdinalIgnoreCase))
                If oParameter Is Nothing Then
                    Throw New ArgumentException("Item not found in this collection: '" & sName & "'.")
                End If
                Return oParameter
            End If
            Return mcolParameters(Convert.ToInt32(vIndex))
        End Get
    End Property

    Friend ReadOnly Property Count() As Integer
        Get
            Return mcolParameters.Count
        End Get
    End Property

End Class

Public Class Parameter

    Private ReadOnly msName As String

    Friend Sub New(ByVal sName As String)
        msName = sName
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public Property Value() As Object = DBNull.Value

End Class
