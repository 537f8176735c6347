' A stand-in for the DAO COM library (the Jet database engine) that hands on to SQLite through
' Mono.Data.Sqlite. This module holds what the DAO classes share: the database file's real path,
' and the conversion of values between the program and SQLite.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports Mono.Data.Sqlite

Friend Module modSqlite

    ''' <summary>
    ''' The text form of a date in the database: Jet date literals (#...#) and Date values are both
    ''' written in it, so they compare equal, and Mono.Data.Sqlite reads it back as a Date.
    ''' </summary>
    Friend Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss"

    ''' <summary>
    ''' True when an optional argument was given: not left out, not Nothing and not Type.Missing.
    ''' </summary>
    Friend Function IsGiven(ByVal vArgument As Object) As Boolean
        Return vArgument IsNot Nothing AndAlso Not TypeOf vArgument Is Reflection.Missing
    End Function

    ''' <summary>
    ''' The program writes Windows paths under its folder (backslashes, any letter case). SQLite
    ''' opens the file itself, so each part of the path is matched here against the folder's real
    ''' entries, without regard to case where no entry has the exact name. A part that matches
    ''' nothing is kept as written (a database about to be created).
    ''' </summary>
    Friend Function ResolvePath(ByVal sPath As String) As String
        Dim sNative As String = sPath
        Dim sRoot As String
        Dim sCurrent As String
        Dim sFound As String

        If Path.DirectorySeparatorChar <> "\"c Then sNative = sNative.Replace("\"c, Path.DirectorySeparatorChar)
        sRoot = If(Path.IsPathRooted(sNative), Path.GetPathRoot(sNative), "")
        sCurrent = sRoot

        For Each sPart As String In sNative.Substring(sRoot.Length).Split(Path.DirectorySeparatorChar)
            If sPart.Length = 0 Then Continue For
            sFound = sPart
            If sPart <> "." AndAlso sPart <> ".." AndAlso Directory.Exists(If(sCurrent.Length = 0, ".", sCurrent)) Then
                For Each sEntry As String In Directory.GetFileSystemEntries(If(sCurrent.Length = 0, ".", sCurrent))
                    Dim sName As String = Path.GetFileName(sEntry)
                    If String.Equals(sName, sPart, StringComparison.Ordinal) Then
                        sFound = sName
                        Exit For
                    ElseIf String.Equals(sName, sPart, StringComparison.OrdinalIgnoreCase) Then
                        sFound = sName
                    End If
                Next
            End If
            sCurrent = Path.Combine(sCurrent, sFound)
        Next

        Return sCurrent
    End Function

    ''' <summary>
    ''' A value as SQLite stores it: Null for Nothing, 1/0 for True/False (so Jet SQL's True and
    ''' False, turned into 1 and 0, find it), DATE_FORMAT text for dates, numbers for enums.
    ''' </summary>
    Friend Function ToSqliteValue(ByVal oValue As Object) As Object
        If oValue Is Nothing OrElse TypeOf oValue Is DBNull Then Return DBNull.Value
        If TypeOf oValue Is Boolean Then Return If(CBool(oValue), 1L, 0L)
        If TypeOf oValue Is Date Then Return CDate(oValue).ToString(DATE_FORMAT, CultureInfo.InvariantCulture)
        If TypeOf oValue Is [Enum] Then Return Convert.ToInt64(oValue, CultureInfo.InvariantCulture)
        If TypeOf oValue Is Single OrElse TypeOf oValue Is Decimal Then Return Convert.ToDouble(oValue, CultureInfo.InvariantCulture)
        If TypeOf oValue Is Char Then Return oValue.ToString()
        Return oValue
    End Function

    Friend Sub AddParameter(ByVal oCommand As SqliteCommand, ByVal sName As String, ByVal oValue As Object)
        oCommand.Parameters.Add(New SqliteParameter(sName, ToSqliteValue(oValue)))
    End Sub

    ''' <summary>
    ''' A column's value as Mono.Data.Sqlite gives it for the column's declared type (a BLOB column
    ''' gives Byte(), BOOLEAN gives Boolean, DATETIME gives Date); DBNull for Null. A stored value
    ''' that its declared type cannot read (text in a DATETIME column) comes back as text.
    ''' </summary>
    Friend Function ReadValue(ByVal oReader As SqliteDataReader, ByVal nIndex As Integer) As Object
        If oReader.IsDBNull(nIndex) Then Return DBNull.Value
        Try
            Return oReader.GetValue(nIndex)
        Catch ex As FormatException
            Return oReader.GetString(nIndex)
        Catch ex As InvalidCastException
            Return oReader.GetString(nIndex)
        End Try
    End Function

End Module
