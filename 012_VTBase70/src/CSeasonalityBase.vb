''' <summary>
''' Abstract seasonality source: derived classes supply the commodity, a Single array of data and
''' its record count.
''' </summary>
Public MustInherit Class CSeasonalityBase
    Implements VTBase70.IOTSeasonalityData

    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity

    Public MustOverride ReadOnly Property Data() As Single()

    Public MustOverride ReadOnly Property NumRecs() As Integer

End Class
