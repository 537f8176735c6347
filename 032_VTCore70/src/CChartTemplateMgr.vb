Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The chart templates, kept in the table ChartTemplates of the settings database: one row a
''' setting of a template ([Name], [Category], [Item], [Value]): its colors (Item = the color's
''' name, Value = the ARGB Integer) and its plots (Item = "Plot1", "Plot2"..., Value = ProgID,
''' plot type, chart zone and the parameters separated by ";", tab-separated).
''' </summary>
<ComClass(CChartTemplateMgrClassID, CChartTemplateMgrInterfaceID)> _
Public Class CChartTemplateMgr

    ''' <summary>
    ''' Stored in the Category column as a Long. TemplateTree turns the name into a folder by
    ''' dropping its first three characters, so 1 gives "enuTrades" and then "Trades".
    ''' </summary>
    Public Enum enuTemplateCategory
        enuChart = 0
        enuTrades = 1
    End Enum

    Private Const TEMPLATE_TABLE As String = "ChartTemplates"
    Private Const DB_LOCALE As String = ";LANGID=0x0409;CP=1252;COUNTRY=0"
    ''' <summary>
    ''' SetItem reads any Item that starts with this prefix as a plot row, so no color property's
    ''' name may start with it.
    ''' </summary>
    Private Const PLOT_ITEM As String = "Plot"

    ''' <summary>
    ''' Used by GetTemplate, TemplateTree and the public SaveTemplate. EditTemplate writes to the
    ''' path it is given instead.
    ''' </summary>
    Private ReadOnly msDbPath As String

    Public Sub New()
        Me.New(AppPath() & OTMDB)
    End Sub

    Public Sub New(ByVal sDbPath As String)
        msDbPath = sDbPath
    End Sub

    ''' <summary>
    ''' The template kept under sName; a new template of that name when none is kept and
    ''' bCreateIfMissing, else Nothing.
    ''' </summary>
    Public Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As CChartTemplate
        ' The whole table is read with no WHERE clause. Rows are matched here by a
        ' case-insensitive name comparison, and rows of other templates are skipped.
        Dim oTemplate As CChartTemplate = Nothing
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oDB As DAO.Database = OpenDatabase(msDbPath)
            Dim rs As DAO.Recordset = oDB.OpenRecordset(TEMPLATE_TABLE, DAO.RecordsetTypeEnum.dbOpenDynaset)

            Do While Not rs.EOF
                If String.Equals(CStr(rs.Fields("Name").Value), sName, StringComparison.OrdinalIgnoreCase) Then
                    ' The first matching row fixes the name as stored and the category. For
                    ' example, GetTemplate("dark", ...) over rows kept under "Dark" returns a
                    ' template named "Dark".
                    If oTemplate Is Nothing Then oTemplate = New CChartTemplate With {.Name = CStr(rs.Fields("Name").Value), .Category = CType(CInt(rs.Fields("Category").Value), enuTemplateCategory)}
                    SetItem(oTemplate, CStr(rs.Fields("Item").Value), CStr(rs.Fields("Value").Value))
                End If
                rs.MoveNext()
            Loop
            rs.Close()
            oDB.Close()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        ' A new template is made only when no row matched, so a template that was partly read is
        ' never replaced by a new one.
        If oTemplate Is Nothing AndAlso bCreateIfMissing Then oTemplate = New CChartTemplate With {.Name = sName}
        Return oTemplate
    End Function

    ''' <summary>
    ''' Keeps oTemplate under its name, in place of what was kept under it.
    ''' </summary>
    Public Sub SaveTemplate(ByVal oTemplate As CChartTemplate)
        SaveTemplate(oTemplate, msDbPath)
    End Sub

    ''' <summary>
    ''' Shows the template's settings; with OK, keeps it in category nCategory of the database
    ''' sDbPath and lets its charts draw it again.
    ''' </summary>
    Public Sub EditTemplate(ByVal oTemplate As CChartTemplate, ByVal sDbPath As String, ByVal nCategory As enuTemplateCategory, ByVal nMode As enuMode)
        Dim sNativeInfo As String = String.Empty
        Try
            ' In automatic tests no window is shown, and nothing is saved or refreshed.
            If gbAutoTesting Then Exit Sub
            Using frm As New Form, oGrid As New PropertyGrid, cmdOK As New Button, cmdCancel As New Button
                frm.Text = TL("Template: %1", oTemplate.Name)
                frm.Size = New Size(360, 420)
                oGrid.Dock = DockStyle.Fill
                ' The PropertyGrid writes each edit straight into oTemplate. Cancel therefore
                ' skips only the saving and Refresh below. Properties marked Browsable(False) are
                ' not shown.
                oGrid.SelectedObject = oTemplate
                cmdOK.Text = TL("OK")
                cmdOK.DialogResult = DialogResult.OK
                cmdOK.Dock = DockStyle.Bottom
                cmdCancel.Text = TL("Cancel")
                cmdCancel.DialogResult = DialogResult.Cancel
                cmdCancel.Dock = DockStyle.Bottom
                ' Docking follows the reverse of this order. Cancel takes the bottom edge, OK goes
                ' above it, and the grid, kept first, fills the rest.
                frm.Controls.AddRange(New Control() {oGrid, cmdOK, cmdCancel})
                frm.AcceptButton = cmdOK
                frm.CancelButton = cmdCancel
                If frm.ShowDialog() <> DialogResult.OK Then Exit Sub
            End Using
            ' The category is set only after OK, so it is stored with the row set that
            ' SaveTemplate writes.
            oTemplate.Category = nCategory
            ' A chart's custom copy is not stored, but its charts still draw it again.
            If Not oTemplate.Custom Then SaveTemplate(oTemplate, sDbPath)
            oTemplate.Refresh()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The kept templates: a directory a category, holding its templates' names.
    ''' </summary>
    Public ReadOnly Property TemplateTree() As CDirectoryTree
        Get
            ' The root is unnamed. Its folders are the categories, and CChart.SetTemplatesMenu
            ' turns each folder into a submenu.
            Dim oTree As New CDirectoryTree With {.Name = String.Empty, .IsDirectory = True}
            Dim sNativeInfo As String = String.Empty
            Try
                Dim oDB As DAO.Database = OpenDatabase(msDbPath)
                Dim rs As DAO.Recordset = oDB.OpenRecordset(TEMPLATE_TABLE, DAO.RecordsetTypeEnum.dbOpenDynaset)

                Do While Not rs.EOF
                    ' A Category outside the enum is rendered as digits. Substring(3) throws when
                    ' there are fewer than three of them, and the error goes to the catch, which
                    ' returns the tree built so far.
                    Dim sCategory As String = CType(CInt(rs.Fields("Category").Value), enuTemplateCategory).ToString.Substring(3)
                    ' Add is called for every row, and a template has one row for each of its
                    ' settings.
                    oTree.Add(sCategory, True).Add(CStr(rs.Fields("Name").Value), False)
                    rs.MoveNext()
                Loop
                rs.Close()
                oDB.Close()
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
            Return oTree
        End Get
    End Property

    Private Sub SaveTemplate(ByVal oTemplate As CChartTemplate, ByVal sDbPath As String)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oDB As DAO.Database = OpenDatabase(sDbPath)
            ' All rows under the name are deleted first, so colors or plots that were removed do
            ' not come back on the next GetTemplate.
            Dim qdf As DAO.QueryDef = oDB.CreateQueryDef("", "PARAMETERS parName Text ( 255 ); DELETE FROM [" & TEMPLATE_TABLE & "] WHERE [Name] = parName")
            Dim oPlots As New CPlotTemplateCollectionCore

            qdf.Parameters("parName").Value = oTemplate.Name
            qdf.Execute()
            qdf = oDB.CreateQueryDef("", "PARAMETERS parName Text ( 255 ), parCategory Long, parItem Text ( 255 ), parValue Memo; " _
                                     & "INSERT INTO [" & TEMPLATE_TABLE & "] ([Name], [Category], [Item], [Value]) VALUES (parName, parCategory, parItem, parValue)")
            qdf.Parameters("parName").Value = oTemplate.Name
            qdf.Parameters("parCategory").Value = CInt(oTemplate.Category)
            ' Reflection picks up every public property whose name starts with "Color". A new
            ' Color property is therefore saved, and read back by SetItem, without other changes.
            ' CStr of &HFF000000 gives "-16777216".
            For Each oProperty As Reflection.PropertyInfo In GetType(CChartTemplate).GetProperties
                If oProperty.Name.StartsWith("Color") Then InsertItem(qdf, oProperty.Name, CStr(oProperty.GetValue(oTemplate, Nothing)))
            Next
            oTemplate.GetPlots(oPlots)
            For j As Integer = 0 To oPlots.Count - 1
                With oPlots(j)
                    ' Plots are numbered from 1. The format "R" round-trips each Single without
                    ' depending on culture, so parameters {1.5, 20} give "1.5;20" and Single.Parse
                    ' restores them.
                    InsertItem(qdf, PLOT_ITEM & (j + 1), String.Join(vbTab, .ProgID, CInt(.Type), CInt(.PlotArea), String.Join(";", Array.ConvertAll(.Parameters, Function(f As Single) f.ToString("R", CultureInfo.InvariantCulture)))))
                End With
            Next j
            oDB.Close()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The same QueryDef is reused for every row. parName and parCategory stay set from
    ''' SaveTemplate, and only the item and value change before each Execute.
    ''' </summary>
    Private Shared Sub InsertItem(ByVal qdf As DAO.QueryDef, ByVal sItem As String, ByVal sValue As String)
        qdf.Parameters("parItem").Value = sItem
        qdf.Parameters("parValue").Value = sValue
        qdf.Execute()
    End Sub

    ''' <summary>
    ''' Sets the template's color or adds its plot that a row keeps.
    ''' </summary>
    Private Shared Sub SetItem(ByVal oTemplate As CChartTemplate, ByVal sItem As String, ByVal sValue As String)
        If sItem.StartsWith(PLOT_ITEM) Then
            ' A plot value needs four tab-separated fields. The fourth may be empty when there are
            ' no parameters, which leaves Parameters at CPlotTemplate's default.
            Dim asValue() As String = sValue.Split(CChar(vbTab))
            Dim oPlot As New CPlotTemplate With {.ProgID = asValue(0), .Type = CType(CInt(asValue(1)), enuPlotType), .PlotArea = CType(CInt(asValue(2)), enuPCDChartZone)}
            If asValue(3).Length > 0 Then oPlot.Parameters = Array.ConvertAll(asValue(3).Split(";"c), Function(s As String) Single.Parse(s, CultureInfo.InvariantCulture))
            ' Plots are added in the order the rows are read.
            oTemplate.AddPlot(oPlot)
        Else
            ' The property is looked up by its exact name, and Items that match no property are
            ' ignored. The value must be an Integer string, as SaveTemplate writes it.
            Dim oProperty As Reflection.PropertyInfo = GetType(CChartTemplate).GetProperty(sItem)
            If Not oProperty Is Nothing Then oProperty.SetValue(oTemplate, CInt(sValue), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The settings database, with the templates' table made at first use.
    ''' </summary>
    Private Shared Function OpenDatabase(ByVal sDbPath As String) As DAO.Database
        Dim oEngine As New DAO.DBEngine
        Dim oDB As DAO.Database

        ' A missing file is created with the given locale. After that, the table check below runs
        ' for both paths.
        If File.Exists(sDbPath) Then
            oDB = oEngine.OpenDatabase(sDbPath)
        Else
            oDB = oEngine.CreateDatabase(sDbPath, DB_LOCALE)
        End If
        Try
            ' The probe returns no rows. Any error is taken to mean that the table is missing, and
            ' the table is then created. If CREATE TABLE also fails, the error reaches the
            ' caller's catch.
            oDB.OpenRecordset("SELECT [Name] FROM [" & TEMPLATE_TABLE & "] WHERE 1 = 0").Close()
        Catch ex As Exception
            oDB.Execute("CREATE TABLE [" & TEMPLATE_TABLE & "] ([Name] TEXT(255), [Category] LONG, [Item] TEXT(255), [Value] MEMO)")
        End Try
        Return oDB
    End Function

End Class
