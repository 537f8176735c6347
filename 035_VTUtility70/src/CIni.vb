Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Settings kept as Section/Item/Value rows in a table of a database. The database and the table
''' are created on first use. Values are stored as text and read back as the type of the default.
''' </summary>
Public Class CIni
    Implements IDisposable

    Private Const DB_LOCALE As String = ";LANGID=0x0409;CP=1252;COUNTRY=0"
    Private Const FORM_POSITION_SECTION As String = "Form Position"
    Private Const COLOR_DIALOG_SECTION As String = "Color Dialog"
    Private Const CUSTOM_COLORS_ITEM As String = "Custom Colors"

    Private moDB As DAO.Database
    Private ReadOnly msTable As String

    Public Sub New(ByVal sDbPath As String, ByVal sTable As String)
        Dim oEngine As New DAO.DBEngine

        msTable = sTable
        If File.Exists(sDbPath) Then
            moDB = oEngine.OpenDatabase(sDbPath)
        Else
            moDB = oEngine.CreateDatabase(sDbPath, DB_LOCALE)
        End If

        Try
            moDB.OpenRecordset("SELECT [Section] FROM [" & msTable & "] WHERE 1 = 0").Close()
        Catch ex As Exception
            moDB.Execute("CREATE TABLE [" & msTable & "] ([Section] TEXT(255), [Item] TEXT(255), [Value] MEMO)")
        End Try
    End Sub

    ''' <summary>
    ''' The value saved under sSection/sItem, as the type of oDefault; oDefault when none is saved.
    ''' </summary>
    Public Function LoadData(Of T)(ByVal sSection As String, ByVal sItem As String, ByVal oDefault As T) As T
        Dim rs As DAO.Recordset = FindItem(sSection, sItem)
        Dim sValue As String = Nothing

        If Not rs.EOF AndAlso Not IsDBNull(rs.Fields("Value").Value) Then
            sValue = CStr(rs.Fields("Value").Value)
        End If
        rs.Close()

        If sValue Is Nothing Then
            Return oDefault
        End If
        Return CType(FromText(sValue, If(oDefault Is Nothing, GetType(T), oDefault.GetType)), T)
    End Function

    Public Sub SaveData(ByVal sSection As String, ByVal sItem As String, ByVal oValue As Object)
        Dim rs As DAO.Recordset = FindItem(sSection, sItem)

        If rs.EOF Then
            rs.AddNew()
            rs.Fields("Section").Value = sSection
            rs.Fields("Item").Value = sItem
        Else
            rs.Edit()
        End If
        rs.Fields("Value").Value = ToText(oValue)
        rs.Update()
        rs.Close()
    End Sub

    Public Sub SaveFormPosition(ByVal oForm As Form)
        SaveFormPosition(oForm, oForm.Name)
    End Sub

    ''' <summary>
    ''' Saves the window state and the bounds the form has when it is neither minimized nor
    ''' maximized.
    ''' </summary>
    Public Sub SaveFormPosition(ByVal oForm As Form, ByVal sKey As String)
        Dim oBounds As Rectangle = If(oForm.WindowState = FormWindowState.Normal, oForm.Bounds, oForm.RestoreBounds)

        SaveData(FORM_POSITION_SECTION, sKey & ".Left", oBounds.Left)
        SaveData(FORM_POSITION_SECTION, sKey & ".Top", oBounds.Top)
        SaveData(FORM_POSITION_SECTION, sKey & ".Width", oBounds.Width)
        SaveData(FORM_POSITION_SECTION, sKey & ".Height", oBounds.Height)
        SaveData(FORM_POSITION_SECTION, sKey & ".WindowState", If(oForm.WindowState = FormWindowState.Maximized, FormWindowState.Maximized, FormWindowState.Normal))
    End Sub

    Public Sub RestoreFormPosition(ByVal oForm As Form, ByVal oDefaultLocation As Point, ByVal oDefaultSize As Size)
        RestoreFormPosition(oForm, oForm.Name, oDefaultLocation, oDefaultSize)
    End Sub

    ''' <summary>
    ''' Puts the form where SaveFormPosition left it, or at the defaults when nothing is saved.
    ''' </summary>
    Public Sub RestoreFormPosition(ByVal oForm As Form, ByVal sKey As String, ByVal oDefaultLocation As Point, ByVal oDefaultSize As Size)
        oForm.StartPosition = FormStartPosition.Manual
        oForm.Location = New Point(LoadData(FORM_POSITION_SECTION, sKey & ".Left", oDefaultLocation.X), LoadData(FORM_POSITION_SECTION, sKey & ".Top", oDefaultLocation.Y))
        oForm.Size = New Size(LoadData(FORM_POSITION_SECTION, sKey & ".Width", oDefaultSize.Width), LoadData(FORM_POSITION_SECTION, sKey & ".Height", oDefaultSize.Height))
        oForm.WindowState = LoadData(FORM_POSITION_SECTION, sKey & ".WindowState", FormWindowState.Normal)
    End Sub

    ''' <summary>
    ''' Gives the colour dialog the custom colours SaveColorDialogCustomColors kept; it keeps its
    ''' own when none are kept.
    ''' </summary>
    Public Sub LoadColorDialogCustomColors(ByVal oDialog As ColorDialog)
        Dim sColors As String = LoadData(COLOR_DIALOG_SECTION, CUSTOM_COLORS_ITEM, String.Empty)

        If sColors.Length > 0 Then
            oDialog.CustomColors = Array.ConvertAll(sColors.Split(","c), Function(s) Integer.Parse(s, CultureInfo.InvariantCulture))
        End If
    End Sub

    Public Sub SaveColorDialogCustomColors(ByVal oDialog As ColorDialog)
        SaveData(COLOR_DIALOG_SECTION, CUSTOM_COLORS_ITEM, String.Join(",", Array.ConvertAll(oDialog.CustomColors, Function(n) n.ToString(CultureInfo.InvariantCulture))))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not moDB Is Nothing Then
            moDB.Close()
            moDB = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The table's rows read whole, positioned on sSection/sItem; at EOF when there is none.
    ''' </summary>
    Private Function FindItem(ByVal sSection As String, ByVal sItem As String) As DAO.Recordset
        Dim rs As DAO.Recordset = moDB.OpenRecordset(msTable, DAO.RecordsetTypeEnum.dbOpenDynaset)

        Do While Not rs.EOF
            If String.Equals(CStr(rs.Fields("Section").Value), sSection, StringComparison.OrdinalIgnoreCase) _
               AndAlso String.Equals(CStr(rs.Fields("Item").Value), sItem, StringComparison.OrdinalIgnoreCase) Then
                Exit Do
            End If
            rs.MoveNext()
        Loop
        Return rs
    End Function

    ''' <summary>
    ''' The value of sItem in the [sSection] of the INI text file sPath (names in any case);
    ''' sDefault when the file, the section or the item is missing.
    ''' </summary>
    Public Shared Function LoadStringFromIni(ByVal sPath As String, ByVal sSection As String, ByVal sItem As String, ByVal sDefault As String) As String
        Dim bInSection As Boolean

        If Not File.Exists(sPath) Then Return sDefault
        For Each sLine As String In File.ReadAllLines(sPath)
            sLine = sLine.Trim
            If sLine.StartsWith("[") AndAlso sLine.EndsWith("]") Then
                bInSection = String.Equals(sLine.Substring(1, sLine.Length - 2).Trim, sSection, StringComparison.OrdinalIgnoreCase)
            ElseIf bInSection AndAlso sLine.Contains("=") AndAlso String.Equals(sLine.Substring(0, sLine.IndexOf("=")).Trim, sItem, StringComparison.OrdinalIgnoreCase) Then
                Return sLine.Substring(sLine.IndexOf("=") + 1).Trim
            End If
        Next sLine
        Return sDefault
    End Function

    Private Shared Function ToText(ByVal oValue As Object) As String
        If oValue Is Nothing Then
            Return String.Empty
        ElseIf TypeOf oValue Is [Enum] Then
            Return Convert.ToInt64(oValue).ToString(CultureInfo.InvariantCulture)
        ElseIf TypeOf oValue Is Date Then
            Return CDate(oValue).ToString("o", CultureInfo.InvariantCulture)
        End If
        Return Convert.ToString(oValue, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function FromText(ByVal sValue As String, ByVal oType As Type) As Object
        If oType.IsEnum Then
            Return [Enum].ToObject(oType, Convert.ToInt64(sValue, CultureInfo.InvariantCulture))
        ElseIf oType Is GetType(Date) Then
            Return Date.Parse(sValue, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
        End If
        Return Convert.ChangeType(sValue, oType, CultureInfo.InvariantCulture)
    End Function

End Class
