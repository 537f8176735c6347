Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports VTBase70

''' <summary>
''' Tools > Options: the program-wide settings of the settings table, the data source, the folder
''' of the CSV data store and the folder of the custom groups.
''' </summary>
Public Class frmOptions
    Inherits Form

    ''' <summary>
    ''' Shares its layout and its data-source list with frmDataSettings, adds a groups folder and
    ''' has no browse button.
    ''' </summary>
    Private ReadOnly cboSource As New ComboBox
    Private ReadOnly txtFolder As New TextBox
    Private ReadOnly txtGroups As New TextBox
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button

    ''' <summary>
    ''' The three arguments are the values shown at opening; the caller reads DataSource, CSVFolder
    ''' and GroupsFolder after ShowDialog returns OK.
    ''' </summary>
    Public Sub New(ByVal sSource As String, ByVal sFolder As String, ByVal sGroups As String)
        Dim lblSource As New Label
        Dim lblFolder As New Label
        Dim lblGroups As New Label

        Text = TL("Options")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(440, 165)

        lblSource.Text = TL("Data source:")
        lblSource.SetBounds(10, 14, 100, 20)
        cboSource.DropDownStyle = ComboBoxStyle.DropDownList
        ' Using the same array as frmDataSettings keeps both dialogs offering the same names in
        ' the same order.
        cboSource.Items.AddRange(frmDataSettings.masDataSources)
        cboSource.SetBounds(115, 10, 150, 24)
        ' An unmatched or empty sSource gives -1 from FindStringExact, which Math.Max turns into
        ' index 0, the first data source.
        cboSource.SelectedIndex = Math.Max(0, cboSource.FindStringExact(sSource))

        lblFolder.Text = TL("CSV data folder:")
        lblFolder.SetBounds(10, 50, 100, 20)
        txtFolder.Text = sFolder
        ' With no browse button, both folder boxes run to the right edge: 115 plus 315 ends at
        ' 430, where the buttons also end.
        txtFolder.SetBounds(115, 46, 315, 24)

        lblGroups.Text = TL("Groups folder:")
        lblGroups.SetBounds(10, 86, 100, 20)
        txtGroups.Text = sGroups
        txtGroups.SetBounds(115, 82, 315, 24)

        cmdOK.Text = TL("OK")
        cmdOK.DialogResult = DialogResult.OK
        ' Enter and Esc reach these buttons through AcceptButton and CancelButton, and the
        ' buttons' DialogResult closes the dialog.
        cmdOK.SetBounds(265, 127, 80, 28)
        cmdCancel.Text = TL("Cancel")
        cmdCancel.DialogResult = DialogResult.Cancel
        cmdCancel.SetBounds(350, 127, 80, 28)
        AcceptButton = cmdOK
        CancelButton = cmdCancel

        Controls.AddRange(New Control() {lblSource, cboSource, lblFolder, txtFolder, lblGroups, txtGroups, cmdOK, cmdCancel})
    End Sub

    Public ReadOnly Property DataSource() As String
        Get
            Return CStr(cboSource.SelectedItem)
        End Get
    End Property

    Public ReadOnly Property CSVFolder() As String
        Get
            Return txtFolder.Text
        End Get
    End Property

    Public ReadOnly Property GroupsFolder() As String
        Get
            ' The text exactly as entered; no path check is made here.
            Return txtGroups.Text
        End Get
    End Property

End Class
