Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports VTBase70

''' <summary>
''' Edit > Data settings: the data source (one of the names the program's globals know) and the
''' folder of the CSV data store.
''' </summary>
Public Class frmDataSettings
    Inherits Form

    ''' <summary>
    ''' The data sources offered (CGlobals knows them by these names); Options offers the same.
    ''' </summary>
    Friend Shared ReadOnly masDataSources() As String = {"Omnidata", "Metastock", "AIQ", "Worden", "CSI", "CSV"}

    ''' <summary>
    ''' A drop-down list only, so no text can be typed and DataSource always returns one of
    ''' masDataSources.
    ''' </summary>
    Private ReadOnly cboSource As New ComboBox
    Private ReadOnly txtFolder As New TextBox
    Private ReadOnly cmdBrowse As New Button
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button

    ''' <summary>
    ''' sSource and sFolder are the values shown at opening. After ShowDialog returns OK, the caller
    ''' reads the user's choice back through DataSource and CSVFolder.
    ''' </summary>
    Public Sub New(ByVal sSource As String, ByVal sFolder As String)
        Dim lblSource As New Label
        Dim lblFolder As New Label

        Text = TL("Data Settings")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(440, 130)

        lblSource.Text = TL("Data source:")
        lblSource.SetBounds(10, 14, 100, 20)
        cboSource.DropDownStyle = ComboBoxStyle.DropDownList
        cboSource.Items.AddRange(masDataSources)
        cboSource.SetBounds(115, 10, 150, 24)
        ' FindStringExact ignores case and gives -1 when sSource matches no entry; Math.Max turns
        ' that -1 into 0. So "csv" selects CSV at index 5, while an empty or unknown source
        ' selects the first entry, Omnidata.
        cboSource.SelectedIndex = Math.Max(0, cboSource.FindStringExact(sSource))

        lblFolder.Text = TL("CSV data folder:")
        lblFolder.SetBounds(10, 50, 100, 20)
        txtFolder.Text = sFolder
        txtFolder.SetBounds(115, 46, 230, 24)
        cmdBrowse.Text = TL("Browse...")
        cmdBrowse.SetBounds(350, 45, 80, 26)
        AddHandler cmdBrowse.Click, AddressOf cmdBrowse_Click

        cmdOK.Text = TL("OK")
        ' Setting DialogResult on the buttons makes a click close the modal dialog with that
        ' result, so no Click handlers are needed.
        cmdOK.DialogResult = DialogResult.OK
        cmdOK.SetBounds(265, 92, 80, 28)
        cmdCancel.Text = TL("Cancel")
        cmdCancel.DialogResult = DialogResult.Cancel
        cmdCancel.SetBounds(350, 92, 80, 28)
        AcceptButton = cmdOK
        CancelButton = cmdCancel

        Controls.AddRange(New Control() {lblSource, cboSource, lblFolder, txtFolder, cmdBrowse, cmdOK, cmdCancel})
    End Sub

    Public ReadOnly Property DataSource() As String
        Get
            Return CStr(cboSource.SelectedItem)
        End Get
    End Property

    Public ReadOnly Property CSVFolder() As String
        Get
            ' The folder as typed or browsed; it is not trimmed and not checked to exist.
            Return txtFolder.Text
        End Get
    End Property

    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using oDialog As New FolderBrowserDialog
            ' The browser opens at the folder currently typed; on Cancel the text box keeps its
            ' text.
            oDialog.SelectedPath = txtFolder.Text
            If oDialog.ShowDialog(Me) = DialogResult.OK Then txtFolder.Text = oDialog.SelectedPath
        End Using
    End Sub

End Class
