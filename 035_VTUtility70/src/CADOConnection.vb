Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.Common
Imports System.IO
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite
Imports VTBase70

''' <summary>
''' A connection to one of the program's database files, run by SQLite (the Jet engine the
''' connection strings name is not to be had here): the file is the "Data Source" of the
''' connection string; the rest of a Jet string is not used.
''' </summary>
Public Class CADOConnection
    Implements IDisposable

    Private msConnect As String
    Private moConnection As SqliteConnection

    Public Sub New()
    End Sub

    Public Sub New(ByVal sConnect As String)
        msConnect = sConnect
    End Sub

    ''' <summary>
    ''' The SQLite connection string of a Jet (or SQLite) one: its data source, a Windows path
    ''' made native.
    ''' </summary>
    Private Shared Function SqliteConnect(ByVal sConnect As String) As String
        Dim sFile As String = String.Empty
        For Each sPart As String In sConnect.Split(";"c)
            Dim nEquals As Integer = sPart.IndexOf("="c)
            If nEquals > 0 AndAlso String.Equals(sPart.Substring(0, nEquals).Trim, "Data Source", StringComparison.OrdinalIgnoreCase) Then sFile = sPart.Substring(nEquals + 1).Trim.Trim(""""c)
        Next sPart
        If Path.DirectorySeparatorChar <> "\"c Then sFile = sFile.Replace("\"c, Path.DirectorySeparatorChar)
        Return "Data Source=" & sFile
    End Function

    Public Sub Open()
        Open(msConnect)
    End Sub

    Public Sub Open(ByVal sConnect As String)
        msConnect = sConnect
        moConnection = New SqliteConnection(SqliteConnect(sConnect))
        moConnection.Open()
    End Sub

    ''' <summary>
    ''' The open connection; its ConnectionString opens another on the same file.
    ''' </summary>
    Public ReadOnly Property Connection() As DbConnection
        Get
            Return moConnection
        End Get
    End Property

    Public Sub Close()
        If Not moConnection Is Nothing Then moConnection.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
        If Not moConnection Is Nothing Then moConnection.Dispose()
        moConnection = Nothing
    End Sub

    Public Function ExecuteNonQuery(ByVal sSQL As String) As Integer
        Using oCommand As New SqliteCommand(sSQL, moConnection)
            Return oCommand.ExecuteNonQuery()
        End Using
    End Function

    Public Function GetDataReaderEx(ByVal sSQL As String) As DbDataReader
        Return New SqliteCommand(sSQL, moConnection).ExecuteReader()
    End Function

    ''' <summary>
    ''' The rows of a query as table sTable; Nothing when there are none.
    ''' </summary>
    Public Function GetDataTable(ByVal sSQL As String, ByVal sTable As String) As DataTable
        Dim oTable As New DataTable(sTable)
        Using oAdapter As New SqliteDataAdapter(sSQL, moConnection)
            oAdapter.Fill(oTable)
        End Using
        If oTable.Rows.Count = 0 Then Return Nothing
        Return oTable
    End Function

    Public Function TableExists(ByVal sTable As String) As Boolean
        Using oCommand As New SqliteCommand("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = @name", moConnection)
            oCommand.Parameters.AddWithValue("@name", sTable)
            Return Convert.ToInt32(oCommand.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' Writes the changed rows of oTable to the table that sSQL selects.
    ''' </summary>
    Public Sub Update(ByVal oTable As DataTable, ByVal sSQL As String)
        Using oAdapter As New SqliteDataAdapter(sSQL, moConnection)
            Using oBuilder As New SqliteCommandBuilder(oAdapter)
                oAdapter.Update(oTable)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' A copy of oTable whose rows are all new (to be inserted by Update).
    ''' </summary>
    Public Shared Function CopyAdd(ByVal oTable As DataTable) As DataTable
        Dim oCopy As DataTable = oTable.Clone()
        For Each oRow As DataRow In oTable.Rows
            If oRow.RowState <> DataRowState.Deleted Then oCopy.Rows.Add(oRow.ItemArray)
        Next oRow
        Return oCopy
    End Function

End Class
