' A stand-in for the DAO COM library (the Jet database engine) that hands on to SQLite through
' Mono.Data.Sqlite. A Recordset holds the rows of its SELECT in memory; AddNew/Edit and Update
' write an INSERT or UPDATE back to the table the SELECT reads, and Delete a DELETE, finding the
' row by its rowid.
Option Strict On
Option Explicit On

Imports Mono.Data.Sqlite

Public Class Recordset

    Private Const ROWID_NAME As String = "__DAO_ROWID"

    Private Enum enuEditMode
        emNone
        emEdit
        emAddNew
    End Enum

    Private moDatabase As Database
    ' The table rows are written back to, as the SELECT names it; "" when they cannot be.
    Private ReadOnly msTable As String
    Private ReadOnly mbReadOnly As Boolean
    Private ReadOnly mcolNames As New List(Of String)
    ' The rows read; a deleted row is Nothing.
    Private ReadOnly mcolRows As New List(Of Object())
    Private ReadOnly mcolRowIds As New List(Of Long)
    Private ReadOnly moFields As Fields
    Private mnPosition As Integer
    Private menuEditMode As enuEditMode = enuEditMode.emNone
    Private maoBuffer() As Object
    Private mabChanged() As Boolean

    Friend Sub New(ByVal oDatabase As Database, ByVal oQuery As CJetSql, ByVal bReadOnly As Boolean)
        Dim oCommand As SqliteCommand = Nothing
        Dim oReader As SqliteDataReader = Nothing
        Dim nFirst As Integer = 0

        moDatabase = oDatabase
        mbReadOnly = bReadOnly
        msTable = oQuery.SourceTable

        Try
            If msTable.Length > 0 Then
                ' Read the rowid with the rows; a source that has none (a view) is read without.
                Try
                    oCommand = oDatabase.NewCommand(oQuery.SqlWithRowId(ROWID_NAME))
                    oReader = oCommand.ExecuteReader()
                    nFirst = 1
                Catch ex As SqliteException
                    If oCommand IsNot Nothing Then oCommand.Dispose()
                    msTable = ""
                End Try
            End If
            If oReader Is Nothing Then
                oCommand = oDatabase.NewCommand(oQuery.Sql)
                oReader = oCommand.ExecuteReader()
            End If

            For nIndex As Integer = nFirst To oReader.FieldCount - 1
                mcolNames.Add(oReader.GetName(nIndex))
            Next
            Do While oReader.Read()
                Dim aoRow(mcolNames.Count - 1) As Object
                For nIndex As Integer = 0 To aoRow.Length - 1
                    aoRow(nIndex) = ReadValue(oReader, nIndex + nFirst)
                Next
                mcolRows.Add(aoRow)
                mcolRowIds.Add(If(nFirst = 1, oReader.GetInt64(0), 0L))
            Loop
        Finally
            If oReader IsNot Nothing Then oReader.Close()
            If oCommand IsNot Nothing Then oCommand.Dispose()
        End Try

        moFields = New Fields(Me, mcolNames)
    End Sub

    ''' <summary>
    ''' True once the position is past the last row (at once when there are no rows).
    ''' </summary>
    Public ReadOnly Property EOF() As Boolean
        Get
            CheckOpen()
            Return mnPosition >= mcolRows.Count
        End Get
    End Property

    Public ReadOnly Property Fields() As Fields
        Get
            CheckOpen()
            Return moFields
        End Get
    End Property

    Public Sub MoveNext()
        CheckCurrent(False)
        menuEditMode = enuEditMode.emNone
        Do
            mnPosition += 1
        Loop While mnPosition < mcolRows.Count AndAlso mcolRows(mnPosition) Is Nothing
    End Sub

    ''' <summary>
    ''' Starts a new row; its fields are Null until set. Update writes it.
    ''' </summary>
    Public Sub AddNew()
        CheckWritable()
        StartEdit(enuEditMode.emAddNew, New Object(mcolNames.Count - 1) {})
        For nIndex As Integer = 0 To maoBuffer.Length - 1
            maoBuffer(nIndex) = DBNull.Value
        Next
    End Sub

    ''' <summary>
    ''' Starts changing the current row. Update writes the fields set since.
    ''' </summary>
    Public Sub Edit()
        CheckWritable()
        CheckCurrent(True)
        StartEdit(enuEditMode.emEdit, CType(mcolRows(mnPosition).Clone(), Object()))
    End Sub

    ''' <summary>
    ''' Writes the row begun by AddNew (INSERT) or the fields changed since Edit (UPDATE ... WHERE
    ''' rowid). A new row goes to the end of the recordset; the position stays where it was.
    ''' </summary>
    Public Sub Update()
        Dim colColumns As New List(Of String)
        Dim colMarkers As New List(Of String)
        Dim colValues As New List(Of Object)
        Dim sSQL As String

        CheckOpen()
        If menuEditMode = enuEditMode.emNone Then
            Throw New InvalidOperationException("Update without AddNew or Edit.")
        End If
        For nIndex As Integer = 0 To mcolNames.Count - 1
            If mabChanged(nIndex) Then
                colColumns.Add("[" & mcolNames(nIndex) & "]")
                colMarkers.Add("@v" & colValues.Count)
                colValues.Add(maoBuffer(nIndex))
            End If
        Next

        If menuEditMode = enuEditMode.emAddNew Then
            If colColumns.Count = 0 Then
                sSQL = "INSERT INTO " & msTable & " DEFAULT VALUES"
            Else
                sSQL = "INSERT INTO " & msTable & " (" & String.Join(", ", colColumns) & ") VALUES (" & String.Join(", ", colMarkers) & ")"
            End If
        ElseIf colColumns.Count > 0 Then
            For nIndex As Integer = 0 To colColumns.Count - 1
                colColumns(nIndex) &= " = " & colMarkers(nIndex)
            Next
            sSQL = "UPDATE " & msTable & " SET " & String.Join(", ", colColumns) & " WHERE rowid = @rowid"
        Else
            sSQL = ""
        End If

        If sSQL.Length > 0 Then
            Using oCommand As SqliteCommand = moDatabase.NewCommand(sSQL)
                For nIndex As Integer = 0 To colValues.Count - 1
                    AddParameter(oCommand, colMarkers(nIndex), colValues(nIndex))
                Next
                If menuEditMode = enuEditMode.emEdit Then AddParameter(oCommand, "@rowid", mcolRowIds(mnPosition))
                oCommand.ExecuteNonQuery()
            End Using
        End If

        If menuEditMode = enuEditMode.emAddNew Then
            Dim bAtEnd As Boolean = (mnPosition >= mcolRows.Count)
            Using oCommand As SqliteCommand = moDatabase.NewCommand("SELECT last_insert_rowid()")
                mcolRowIds.Add(Convert.ToInt64(oCommand.ExecuteScalar()))
            End Using
            mcolRows.Add(maoBuffer)
            If bAtEnd Then mnPosition = mcolRows.Count
        Else
            mcolRows(mnPosition) = maoBuffer
        End If
        menuEditMode = enuEditMode.emNone
        maoBuffer = Nothing
    End Sub

    ''' <summary>
    ''' Deletes the current row from the table. No row is current then until MoveNext.
    ''' </summary>
    Public Sub Delete()
        CheckWritable()
        CheckCurrent(True)
        menuEditMode = enuEditMode.emNone
        Using oCommand As SqliteCommand = moDatabase.NewCommand("DELETE FROM " & msTable & " WHERE rowid = @rowid")
            AddParameter(oCommand, "@rowid", mcolRowIds(mnPosition))
            oCommand.ExecuteNonQuery()
        End Using
        mcolRows(mnPosition) = Nothing
    End Sub

    ''' <summary>
    ''' Closes the recordset; an AddNew or Edit not yet written by Update is dropped.
    ''' </summary>
    Public Sub Close()
        moDatabase = Nothing
        mcolRows.Clear()
        mcolRowIds.Clear()
        menuEditMode = enuEditMode.emNone
    End Sub

    ''' <summary>
    ''' The value of a field: the edit buffer's during AddNew/Edit, the current row's otherwise.
    ''' </summary>
    Friend Function GetValue(ByVal nIndex As Integer) As Object
        CheckOpen()
        If menuEditMode <> enuEditMode.emNone Then Return maoBuffer(nIndex)
        CheckCurrent(True)
        Return mcolRows(mnPosition)(nIndex)
    End Function

    Friend Sub SetValue(ByVal nIndex As Integer, ByVal oValue As Object)
        CheckOpen()
        If menuEditMode = enuEditMode.emNone Then
            Throw New InvalidOperationException("Update or CancelUpdate without AddNew or Edit.")
        End If
        maoBuffer(nIndex) = If(oValue, DBNull.Value)
        mabChanged(nIndex) = True
    End Sub

    Private Sub StartEdit(ByVal nMode As enuEditMode, ByVal aoBuffer() As Object)
        menuEditMode = nMode
        maoBuffer = aoBuffer
        mabChanged = New Boolean(mcolNames.Count - 1) {}
    End Sub

    Private Sub CheckOpen()
        If moDatabase Is Nothing Then
            Throw New InvalidOperationException("Object invalid or no longer set: the recordset is closed.")
        End If
    End Sub

    Private Sub CheckCurrent(ByVal bNotDeleted As Boolean)
        CheckOpen()
        If mnPosition >= mcolRows.Count Then
            Throw New InvalidOperationException("No current record.")
        End If
        If bNotDeleted AndAlso mcolRows(mnPosition) Is Nothing Then
            Throw New InvalidOperationException("Record is deleted.")
        End If
    End Sub

    Private Sub CheckWritable()
        CheckOpen()
        If mbReadOnly OrElse msTable.Length = 0 Then
            Throw New InvalidOperationException("Cannot update. Database or object is read-only.")
        End If
    End Sub

End Class
