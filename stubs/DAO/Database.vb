' A stand-in for the DAO COM library (the Jet database engine) that hands on to SQLite through
' Mono.Data.Sqlite. A Database is an open connection to one SQLite file.
Option Strict On
Option Explicit On

Imports Mono.Data.Sqlite

Public Class Database

    Private moConnection As SqliteConnection
    Private ReadOnly msName As String
    Private ReadOnly mbReadOnly As Boolean
    Private mnRecordsAffected As Integer

    Friend Sub New(ByVal sName As String, ByVal sPath As String, ByVal bReadOnly As Boolean, ByVal bCreate As Boolean)
        Dim oBuilder As New SqliteConnectionStringBuilder

        msName = sName
        mbReadOnly = bReadOnly
        oBuilder.DataSource = sPath
        oBuilder.Version = 3
        oBuilder.FailIfMissing = Not bCreate
        oBuilder.ReadOnly = bReadOnly
        oBuilder.Pooling = False
        ' Seconds to wait while another connection holds the file locked.
        oBuilder.DefaultTimeout = 30

        moConnection = New SqliteConnection(oBuilder.ToString())
        moConnection.Open()
    End Sub

    ''' <summary>
    ''' The path the database was opened or created with.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Friend ReadOnly Property IsReadOnly() As Boolean
        Get
            Return mbReadOnly
        End Get
    End Property

    ''' <summary>
    ''' Runs an action query (INSERT, UPDATE, DELETE, CREATE, ALTER, DROP) written in Jet SQL.
    ''' An error always raises; SQLite undoes a statement that fails, which is what dbFailOnError
    ''' asks of Jet.
    ''' </summary>
    Public Sub Execute(ByVal sQuery As String, Optional ByVal vOptions As Object = Nothing)
        Dim oQuery As New CJetSql(sQuery)

        Using oCommand As SqliteCommand = NewCommand(oQuery.Sql)
            mnRecordsAffected = oCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The number of rows the last Execute changed.
    ''' </summary>
    Public ReadOnly Property RecordsAffected() As Integer
        Get
            Return mnRecordsAffected
        End Get
    End Property

    ''' <summary>
    ''' Reads the rows of a SELECT (or of a table, given its name) into a recordset. vType is a
    ''' RecordsetTypeEnum (dynaset when left out), vOptions a RecordsetOptionEnum; the lock
    ''' option is accepted.
    ''' </summary>
    Public Function OpenRecordset(ByVal sName As String, Optional ByVal vType As Object = Nothing, Optional ByVal vOptions As Object = Nothing, Optional ByVal vLockEdit As Object = Nothing) As Recordset
        Dim nType As RecordsetTypeEnum = RecordsetTypeEnum.dbOpenDynaset
        Dim nOptions As Integer = 0
        Dim sSQL As String = sName

        If IsGiven(vType) Then nType = CType(Convert.ToInt32(vType), RecordsetTypeEnum)
        If IsGiven(vOptions) Then nOptions = Convert.ToInt32(vOptions)
        If Not CJetSql.IsStatement(sName) Then
            sSQL = "SELECT * FROM [" & sName.Trim().Trim("["c, "]"c) & "]"
        End If

        Return New Recordset(Me, New CJetSql(sSQL), _
                             mbReadOnly OrElse (nOptions And RecordsetOptionEnum.dbReadOnly) <> 0 OrElse _
                             nType = RecordsetTypeEnum.dbOpenSnapshot OrElse nType = RecordsetTypeEnum.dbOpenForwardOnly)
    End Function

    ''' <summary>
    ''' A query to run with parameters. The name is kept; the query is not stored in the file.
    ''' </summary>
    Public Function CreateQueryDef(Optional ByVal sName As String = "", Optional ByVal sSQLText As String = "") As QueryDef
        Return New QueryDef(Me, sName, sSQLText)
    End Function

    Public Sub Close()
        If moConnection IsNot Nothing Then
            moConnection.Close()
            moConnection.Dispose()
            moConnection = Nothing
        End If
    End Sub

    Friend Function NewCommand(ByVal sSQL As String) As SqliteCommand
        Dim oCommand As SqliteCommand

        If moConnection Is Nothing Then
            Throw New InvalidOperationException("Object invalid or no longer set: database '" & msName & "' is closed.")
        End If
        oCommand = moConnection.CreateCommand()
        oCommand.CommandText = sSQL
        Return oCommand
    End Function

End Class
