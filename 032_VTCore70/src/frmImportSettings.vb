Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' Tools > Import Prior Settings: the user picks the folder of a prior installation, and the
''' entries of its settings database's INI table are copied into this installation's.
''' </summary>
Public Class frmImportSettings
    Inherits Form

    Private Const INI_TABLE As String = "INI"

    ''' <summary>
    ''' Asks for the prior installation's folder and imports its settings.
    ''' </summary>
    Public Sub Display()
        Using dlgFolder As New FolderBrowserDialog
            dlgFolder.Description = TL("Select the folder of the prior installation")
            dlgFolder.ShowNewFolderButton = False
            If dlgFolder.ShowDialog() = DialogResult.OK Then ImportSettings(dlgFolder.SelectedPath)
        End Using
    End Sub

    ''' <summary>
    ''' Copies every entry of the INI table of sFolder's settings database into this installation's
    ''' settings and reports how many came over; -1 when sFolder holds no settings database.
    ''' </summary>
    Public Function ImportSettings(ByVal sFolder As String) As Integer
        Dim sDbPath As String = sFolder & OTMDB
        Dim nCount As Integer

        If Not File.Exists(sDbPath) Then
            Report(TL("File not found: %1", sDbPath))
            Return -1
        End If

        Dim oDB As DAO.Database = New DAO.DBEngine().OpenDatabase(sDbPath)
        Try
            Dim rs As DAO.Recordset = oDB.OpenRecordset("SELECT [Section], [Item], [Value] FROM [" & INI_TABLE & "]")
            Do While Not rs.EOF
                goGlobals.goIni.SaveData(CStr(rs.Fields("Section").Value), CStr(rs.Fields("Item").Value), If(IsDBNull(rs.Fields("Value").Value), String.Empty, rs.Fields("Value").Value))
                nCount += 1
                rs.MoveNext()
            Loop
            rs.Close()
        Finally
            oDB.Close()
        End Try

        Report(TL("%1 settings imported from %2", nCount, sFolder))
        Return nCount
    End Function

    Private Sub Report(ByVal sResult As String)
        modOTError.Log("{0}: {1}", TL("Import prior settings"), sResult)
        If Not gbAutoTesting Then
            MsgBox(sResult, MsgBoxStyle.Information, TL("Import prior settings"))
        End If
    End Sub

End Class
