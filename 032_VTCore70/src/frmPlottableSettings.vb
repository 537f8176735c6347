Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The settings of a chart's indicator or system: its parameters, and the style and width of its
''' lines, one row each.
''' </summary>
<ComClass(frmPlottableSettingsClassId, frmPlottableSettingsInterfaceId)> _
Public Class frmPlottableSettings
    Inherits Form

    ''' <summary>
    ''' ShowForm relies on a fixed row order when it reads the values back: all parameters come
    ''' first, then a style row and a width row for each line.
    ''' </summary>
    Private ReadOnly grdSettings As New DataGridView
    Private ReadOnly cmdOK As New Button
    Private ReadOnly cmdCancel As New Button

    Public Sub New()
        Size = New Size(360, 320)
        grdSettings.Dock = DockStyle.Fill
        grdSettings.AllowUserToAddRows = False
        grdSettings.RowHeadersVisible = False
        grdSettings.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        grdSettings.Columns.Add("Setting", TL("Setting"))
        grdSettings.Columns.Add("Value", TL("Value"))
        ' Only the Value column can be edited; the Setting column holds the labels.
        grdSettings.Columns(0).ReadOnly = True
        cmdOK.Text = TL("OK")
        cmdOK.Dock = DockStyle.Bottom
        cmdOK.DialogResult = DialogResult.OK
        cmdCancel.Text = TL("Cancel")
        cmdCancel.Dock = DockStyle.Bottom
        cmdCancel.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {grdSettings, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
    End Sub

    ''' <summary>
    ''' Shows the settings of the plot's plottable and, with OK, sets the values entered; True
    ''' when they are set. Values that are no numbers, or that the plottable finds invalid, are
    ''' reported and the plottable is left as it was.
    ''' </summary>
    Public Function ShowForm(ByVal oSystemPlot As IOTSystemPlotEx, ByVal oChart As CChart) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oPlottable As INSPlottable = CType(oSystemPlot.GetChild, INSPlottable)
            ' Keeps the parameters as they were before editing, so a failed entry can put them
            ' back; with no parameters the array is empty.
            Dim afOld(oPlottable.NumParameters - 1) As Single
            Dim sError As String = String.Empty

            Text = oPlottable.ShortName
            For j As Integer = 0 To oPlottable.NumParameters - 1
                afOld(j) = oPlottable.ParameterValue(j)
                ' Formatted in the current culture and parsed back below in the same culture, so a
                ' comma decimal separator survives the round trip.
                grdSettings.Rows.Add(TL("Parameter %1", j + 1), afOld(j).ToString(CultureInfo.CurrentCulture))
            Next j
            For j As Integer = 0 To oPlottable.NumLines - 1
                grdSettings.Rows.Add(TL("%1 style", oPlottable.LineName(j)), CInt(oPlottable.LineStyle(j)))
                grdSettings.Rows.Add(TL("%1 width", oPlottable.LineName(j)), oPlottable.LineWidth(j))
            Next j
            ' Under automated testing no dialog is shown and nothing is changed.
            If gbAutoTesting OrElse ShowDialog() <> DialogResult.OK Then Return False

            Try
                For j As Integer = 0 To oPlottable.NumParameters - 1
                    ' A text that is no number makes Single.Parse throw FormatException;
                    ' parameters already assigned stay set until they are restored below.
                    oPlottable.ParameterValue(j) = Single.Parse(CStr(grdSettings.Rows(j).Cells(1).Value), CultureInfo.CurrentCulture)
                Next j
                For j As Integer = 0 To oPlottable.NumLines - 1
                    oPlottable.LineStyle(j) = CType(CInt(grdSettings.Rows(oPlottable.NumParameters + 2 * j).Cells(1).Value), enuLineStyle)
                    oPlottable.LineWidth(j) = CShort(grdSettings.Rows(oPlottable.NumParameters + 2 * j + 1).Cells(1).Value)
                Next j
            Catch ex As FormatException
                sError = ex.Message
            End Try
            ' AndAlso calls ValidParameters only when parsing succeeded; it can fill sError with
            ' the reason the values are refused.
            If sError.Length = 0 AndAlso oPlottable.ValidParameters(sError) Then Return True

            For j As Integer = 0 To afOld.Length - 1
                oPlottable.ParameterValue(j) = afOld(j)
            Next j
            ' Shows either the parse message or the plottable's reason; the function then falls
            ' through to return False.
            MsgBox(sError, MsgBoxStyle.Exclamation, Text)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Only exceptions that FilterNativeException accepts are logged here; any other
            ' propagates to the caller.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return False
    End Function

End Class
