Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTUtility70

''' <summary>
''' A chart book: its name and its pages of charts, kept in the INI table of the settings
''' database under the section "Chart Book: " and its name: Pages (their number), Page1, Page2...
''' (their names) and "Page1 Charts"... (a line a chart: symbol, country, exchange, symbol type,
''' periodicity and compression, tab-separated).
''' </summary>
<ComClass(CBookClassId, CBookInterfaceId)> _
Public Class CBook

    Private Const BOOK_SECTION As String = "Chart Book: "
    Private Const PAGES_ITEM As String = "Pages"
    Private Const PAGE_ITEM As String = "Page"
    Private Const CHARTS_ITEM As String = " Charts"

    Private msName As String = String.Empty
    Private ReadOnly mcolPages As New List(Of CPage)

    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal value As String)
            msName = value
        End Set
    End Property

    Public ReadOnly Property Pages() As List(Of CPage)
        Get
            Return mcolPages
        End Get
    End Property

    ''' <summary>
    ''' A new empty page at the end of the book.
    ''' </summary>
    Public Function AddPage(ByVal sName As String) As CPage
        Dim oPage As New CPage With {.Name = sName}

        mcolPages.Add(oPage)
        Return oPage
    End Function

    ''' <summary>
    ''' Keeps the book in oIni under its name, in place of what was kept under it.
    ''' </summary>
    Public Sub Save(ByVal oIni As CIni)
        Dim sSection As String = BOOK_SECTION & msName

        oIni.SaveData(sSection, PAGES_ITEM, mcolPages.Count)
        For j As Integer = 0 To mcolPages.Count - 1
            oIni.SaveData(sSection, PAGE_ITEM & (j + 1), mcolPages(j).Name)
            oIni.SaveData(sSection, PAGE_ITEM & (j + 1) & CHARTS_ITEM, String.Join(vbLf, mcolPages(j).Charts.ConvertAll(Function(t As CPage.tChart) String.Join(vbTab, t.sSymbol, t.sCountry, t.sExchange, CInt(t.nSymbolType), CInt(t.nPeriodicity), t.nCompression))))
        Next j
    End Sub

    ''' <summary>
    ''' The pages kept in oIni under the book's name, in place of the book's; none when none are
    ''' kept.
    ''' </summary>
    Public Sub Load(ByVal oIni As CIni)
        Dim sSection As String = BOOK_SECTION & msName

        mcolPages.Clear()
        For j As Integer = 1 To oIni.LoadData(sSection, PAGES_ITEM, 0)
            Dim oPage As CPage = AddPage(oIni.LoadData(sSection, PAGE_ITEM & j, String.Empty))
            Dim sCharts As String = oIni.LoadData(sSection, PAGE_ITEM & j & CHARTS_ITEM, String.Empty)

            If sCharts.Length = 0 Then Continue For
            For Each sChart As String In sCharts.Split(CChar(vbLf))
                Dim asField() As String = sChart.Split(CChar(vbTab))
                oPage.AddChart(asField(0), asField(1), asField(2), CType(CInt(asField(3)), enuSymbolType), CType(CInt(asField(4)), enuPeriodicity), CShort(asField(5)))
            Next
        Next j
    End Sub

End Class
