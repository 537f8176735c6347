' A stand-in for the DAO COM library (the Jet database engine) that hands on to SQLite through
' Mono.Data.Sqlite. DBEngine opens and creates the database files; each is an SQLite file.
Option Strict On
Option Explicit On

Imports System.IO

Public Class DBEngine

    ''' <summary>
    ''' Opens an existing database file. bReadOnly opens it for reading only; the exclusive option
    ''' (vOptions) is accepted and SQLite's own file locking applies.
    ''' </summary>
    Public Function OpenDatabase(ByVal sName As String, Optional ByVal vOptions As Object = Nothing, Optional ByVal vReadOnly As Object = Nothing) As Database
        Dim sPath As String = ResolvePath(sName)

        If Not File.Exists(sPath) Then
            Throw New FileNotFoundException("Could not find file '" & sName & "'.", sName)
        End If

        Return New Database(sName, sPath, IsGiven(vReadOnly) AndAlso Convert.ToBoolean(vReadOnly), False)
    End Function

    ''' <summary>
    ''' Creates a new, empty database file; as with Jet, an existing file is an error. The locale
    ''' (";LANGID=...;CP=...;COUNTRY=...") is accepted; SQLite keeps its text in UTF-8.
    ''' </summary>
    Public Function CreateDatabase(ByVal sName As String, ByVal sLocale As String) As Database
        Dim sPath As String = ResolvePath(sName)

        If File.Exists(sPath) Then
            Throw New IOException("Database '" & sName & "' already exists.")
        End If

        Return New Database(sName, sPath, False, True)
    End Function

End Class
