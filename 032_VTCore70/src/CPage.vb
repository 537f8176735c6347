Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VTBase70

''' <summary>
''' A page of a chart book: its name and its charts, each a symbol's bars of a periodicity and
''' compression, opened as chart windows while the page is shown.
''' </summary>
<ComClass(CPageClassId, CPageInterfaceId)> _
Public Class CPage

    ''' <summary>
    ''' A chart of the page.
    ''' </summary>
    Public Structure tChart
        Public sSymbol As String
        Public sCountry As String
        Public sExchange As String
        Public nSymbolType As enuSymbolType
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Short
    End Structure

    Private msName As String = String.Empty
    Private ReadOnly mcolCharts As New List(Of tChart)
    Private ReadOnly mcolWindows As New List(Of frmChart)

    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
        End Set
    End Property

    ''' <summary>
    ''' The page's charts, in the order their windows open.
    ''' </summary>
    Public ReadOnly Property Charts() As List(Of tChart)
        Get
            Return mcolCharts
        End Get
    End Property

    ''' <summary>
    ''' The chart windows open while the page is shown; one closed by the user leaves its chart on
    ''' the page.
    ''' </summary>
    Public ReadOnly Property Windows() As List(Of frmChart)
        Get
            Return mcolWindows
        End Get
    End Property

    Public Sub AddChart(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        mcolCharts.Add(New tChart With {.sSymbol = sSymbol, .sCountry = sCountry, .sExchange = sExchange, .nSymbolType = nSymbolType, .nPeriodicity = nPeriodicity, .nCompression = nCompression})
    End Sub

    ''' <summary>
    ''' Opens a chart window of each chart, in place of those open; children of oParent when it is
    ''' given.
    ''' </summary>
    Public Sub Show(ByVal oParent As Form)
        Hide()
        For Each tItem As tChart In mcolCharts
            Dim frm As New frmChart(tItem.sSymbol, tItem.sCountry, tItem.sExchange, tItem.nSymbolType, tItem.nPeriodicity, tItem.nCompression)
            AddHandler frm.FormClosed, AddressOf WindowClosed
            If Not oParent Is Nothing Then frm.MdiParent = oParent
            mcolWindows.Add(frm)
            frm.Show()
        Next
    End Sub

    ''' <summary>
    ''' Closes the page's chart windows.
    ''' </summary>
    Public Sub Hide()
        For Each frm As frmChart In mcolWindows.ToArray
            frm.Close()
        Next
    End Sub

    Private Sub WindowClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        mcolWindows.Remove(CType(sender, frmChart))
    End Sub

End Class
