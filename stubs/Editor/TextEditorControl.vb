' A stand-in for the third-party script editor control (Editor.TextEditorControl and
' Editor.Document.DocumentEventArgs), which cannot be had here, over a Windows Forms multi-line
' TextBox. It holds only what the program uses: the script's text and the DocumentChanged event,
' raised on each change of the text with the document whose TextContent is that text. No syntax
' colouring, folding or completion.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports Editor.Document

Namespace Document

    ''' <summary>
    ''' The edited document: its whole text.
    ''' </summary>
    Public Interface IDocument
        ReadOnly Property TextContent As String
    End Interface

    Public Class DocumentEventArgs
        Inherits EventArgs

        Public ReadOnly Property Document As IDocument

        Public Sub New(ByVal oDocument As IDocument)
            Document = oDocument
        End Sub
    End Class

End Namespace

Public Class TextEditorControl
    Inherits UserControl
    Implements IDocument

    Public Event DocumentChanged As EventHandler(Of DocumentEventArgs)

    Private WithEvents moTextBox As TextBox

    Public Sub New()
        MyBase.New()
        moTextBox = New TextBox()
        moTextBox.Multiline = True
        moTextBox.AcceptsReturn = True
        moTextBox.AcceptsTab = True
        moTextBox.WordWrap = False
        moTextBox.ScrollBars = ScrollBars.Both
        moTextBox.Font = New Font(FontFamily.GenericMonospace, 9.0!)
        moTextBox.Dock = DockStyle.Fill
        Controls.Add(moTextBox)
    End Sub

    ''' <summary>
    ''' The script's text.
    ''' </summary>
    Public Overrides Property Text As String
        Get
            Return moTextBox.Text
        End Get
        Set(ByVal value As String)
            moTextBox.Text = value
        End Set
    End Property

    Public ReadOnly Property TextContent As String Implements IDocument.TextContent
        Get
            Return moTextBox.Text
        End Get
    End Property

    Private Sub moTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles moTextBox.TextChanged
        RaiseEvent DocumentChanged(Me, New DocumentEventArgs(Me))
    End Sub

End Class
