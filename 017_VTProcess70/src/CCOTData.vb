Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' Commitments-of-traders and seasonality data of the commodities. They come from the COT and
''' seasonality databases (COTDATABASE, SEASONALITYDATABASE), which the program does not ship:
''' a commodity without data gets Nothing, and its DP no COT or seasonality calculations.
''' </summary>
Friend Class CCOTData

    ''' <summary>
    ''' Looks up commitments-of-traders and seasonality records by commodity name, ignoring case.
    ''' CCOTData and CSeasonality each keep a dictionary from commodity to record, and their
    ''' indexers return the record or Nothing. CCOTCommodityData and CSeasonalityData expose a
    ''' record's fields read-only through their base classes.
    ''' </summary>
    Private ReadOnly mcolCommodities As New Generic.Dictionary(Of String, CCOTCommodityData)(StringComparer.OrdinalIgnoreCase)

    Default Public ReadOnly Property Item(ByVal sCommodity As String, ByVal bLoad As Boolean) As CCOTCommodityData
        Get
            Dim oData As CCOTCommodityData = Nothing
            ' Appending String.Empty turns a Nothing name into an empty string, so TryGetValue
            ' never gets a null key and throws. A missing or empty name gives Nothing.
            mcolCommodities.TryGetValue(sCommodity & String.Empty, oData)
            Return oData
        End Get
    End Property

End Class

Friend Class CCOTCommodityData
    Inherits CCOTCommodityDataBase

    Private msCommodity As String
    Private msExchange As String
    Private msDescription As String

    Public Overrides ReadOnly Property Commodity() As String
        Get
            Return msCommodity
        End Get
    End Property

    Public Overrides ReadOnly Property Exchange() As String
        Get
            Return msExchange
        End Get
    End Property

    Public Overrides ReadOnly Property Description() As String
        Get
            Return msDescription
        End Get
    End Property

End Class

Friend Class CSeasonality

    Private ReadOnly mcolCommodities As New Generic.Dictionary(Of String, CSeasonalityData)(StringComparer.OrdinalIgnoreCase)

    Default Public ReadOnly Property Item(ByVal sCommodity As String, ByVal bLoad As Boolean) As CSeasonalityData
        Get
            Dim oData As CSeasonalityData = Nothing
            ' As above, a Nothing name becomes an empty string before the lookup, and an unknown
            ' commodity gives Nothing.
            mcolCommodities.TryGetValue(sCommodity & String.Empty, oData)
            Return oData
        End Get
    End Property

End Class

Friend Class CSeasonalityData
    Inherits CSeasonalityBase

    Private msCommodity As String
    ''' <summary>
    ''' Starts as an empty array, so Data is never Nothing and NumRecs is 0 until data is set.
    ''' </summary>
    Private mafData() As Single = New Single() {}

    Public Overrides ReadOnly Property Commodity() As String
        Get
            Return msCommodity
        End Get
    End Property

    Public Overrides ReadOnly Property Data() As Single()
        Get
            Return mafData
        End Get
    End Property

    Public Overrides ReadOnly Property NumRecs() As Integer
        Get
            Return mafData.Length
        End Get
    End Property

End Class
