Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' Help > About: the program's name, version and build, and whether it is registered.
''' </summary>
<ComClass(frmAboutClassID, frmAboutInterfaceID)> _
Public Class frmAbout
    Inherits Form

    Private ReadOnly lblInfo As New Label
    Private ReadOnly cmdOK As New Button

    Public Sub New()
        Size = New Size(320, 180)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        lblInfo.Dock = DockStyle.Fill
        lblInfo.TextAlign = ContentAlignment.MiddleCenter
        cmdOK.Text = TL("OK")
        cmdOK.Dock = DockStyle.Bottom
        cmdOK.DialogResult = DialogResult.OK
        Controls.AddRange(New Control() {lblInfo, cmdOK})
        AcceptButton = cmdOK
        CancelButton = cmdOK
    End Sub

    ''' <summary>
    ''' The lines the window shows: name, version and build from the globals, and the registration
    ''' state the licence check gives.
    ''' </summary>
    Private ReadOnly Property AboutText() As String
        Get
            Dim oSecurity As New CSecurity
            Return TL("VisualTrader %1", goGlobals.DISPLAY_VER) & vbCrLf & _
                TL("Version %1.%2 build %3", goGlobals.DISPLAY_VER, goGlobals.PRODUCT_VERSION_RELEASE, goGlobals.BUILD_NUMBER) & vbCrLf & vbCrLf & _
                If(oSecurity.AuthorizedRT, TL("Registered"), TL("Not registered"))
        End Get
    End Property

    ''' <summary>
    ''' Shows the window until it is closed; not while the program runs its own tests.
    ''' </summary>
    Public Sub ShowForm()
        Dim sNativeInfo As String = String.Empty
        Try
            Text = TL("About VisualTrader")
            lblInfo.Text = AboutText
            If Not gbAutoTesting Then ShowDialog()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
