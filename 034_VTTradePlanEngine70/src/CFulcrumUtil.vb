' Shared helpers for symbol lookups: one builds a composite collection key, and the others return
' fixed defaults for country, exchange and symbol type, plus an all-symbols label.
Imports VTBase70

Friend Class CFulcrumUtil

	Friend Shared Function CollectionKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
		' Joins the four parts with hyphens, writing the enum as its integer. For example, IBM,
		' US, NYSE and a type valued 1 give "IBM-US-NYSE-1".
		Return sSymbol & "-" & sCountry & "-" & sExchange & "-" & CInt(nSymbolType)
	End Function

	Friend Shared ReadOnly Property AllSymbols() As String
		Get
			Return "ALL Symbols"
		End Get
	End Property

	Friend Shared ReadOnly Property DefaultCountry() As String
		Get
			Return "US"
		End Get
	End Property

	Friend Shared ReadOnly Property DefaultExchange() As String
		Get
			Return "NYSE"
		End Get
	End Property

	Friend Shared ReadOnly Property DefaultSymbolType() As enuSymbolType
		Get
			Return enuSymbolType.enuSymbolTypeStock
		End Get
	End Property

End Class
