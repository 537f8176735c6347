Option Strict On
Option Explicit On

Imports System.IO

''' <summary>
''' A symbols database: a DAO (SQLite stand-in) file, opened at sPath, or made there with the
''' table [DatabaseInfo] ([Version]) holding the version of its layout.
''' </summary>
Public Class CClientDatabase

    ''' <summary>
    ''' The version of the layout a new database gets: [Symbols] and [UnderlyingSymbols] (CDBCD).
    ''' </summary>
    Public Shared ReadOnly LayoutVersion As New Version(1, 0)

    Private Const DB_LOCALE As String = ";LANGID=0x0409;CP=1252;COUNTRY=0"

    Private ReadOnly moDB As DAO.Database

    ''' <summary>
    ''' Opens the file, or creates it (and its folder).
    ''' </summary>
    Public Sub New(ByVal sPath As String)
        Dim oEngine As New DAO.DBEngine
        Dim qdf As DAO.QueryDef

        If File.Exists(sPath) Then
            moDB = oEngine.OpenDatabase(sPath)
        Else
            Directory.CreateDirectory(Path.GetDirectoryName(sPath))
            moDB = oEngine.CreateDatabase(sPath, DB_LOCALE)
            moDB.Execute("CREATE TABLE [DatabaseInfo] ([Version] TEXT(20))")
            qdf = moDB.CreateQueryDef("", "PARAMETERS parVersion Text ( 20 ); INSERT INTO [DatabaseInfo] ([Version]) VALUES (parVersion)")
            qdf.Parameters("parVersion").Value = LayoutVersion.ToString
            qdf.Execute(DAO.RecordsetOptionEnum.dbFailOnError)
        End If
    End Sub

    Public ReadOnly Property Database() As DAO.Database
        Get
            Return moDB
        End Get
    End Property

    Public ReadOnly Property DatabaseVersion() As Version
        Get
            Return New Version(CStr(ExecuteScalar("SELECT [Version] FROM [DatabaseInfo]")))
        End Get
    End Property

    ''' <summary>
    ''' The first field of the first row the query gives; Nothing when it gives none.
    ''' </summary>
    Public Function ExecuteScalar(ByVal sSQL As String) As Object
        Dim rs As DAO.Recordset = moDB.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenSnapshot)

        Try
            If rs.EOF Then Return Nothing
            Return rs.Fields(0).Value
        Finally
            rs.Close()
        End Try
    End Function

    ''' <summary>
    ''' Runs an action query; the number of rows it changed.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sSQL As String) As Integer
        moDB.Execute(sSQL, DAO.RecordsetOptionEnum.dbFailOnError)
        Return moDB.RecordsAffected
    End Function

End Class
