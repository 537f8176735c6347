''' <summary>
''' Describes one market symbol through fixed identity properties, contract specifications and an
''' open-ended store of named fields that typed Get/Set pairs read and write. Initialize sets up the
''' current object from symbol, country, exchange and type. GetSymbol takes the same four values but
''' returns an INSSymbol object instead. BeginUpdate and EndUpdate form an argument-less pair, so
''' every BeginUpdate should be matched by an EndUpdate. The repository members look symbols up by
''' name and can fill a tSymbol structure.
''' </summary>
<System.Runtime.InteropServices.Guid("7C20F557-F63A-49D4-8C57-25259B101B23")> Public Interface INSSymbol

    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As INSSymbol
    Sub Dispose()

    Sub BeginUpdate()
    Sub EndUpdate()

    #Region "Symbol Information"
    #Region "General Information"
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property MainExchange() As String
    ReadOnly Property ExchangeAll() As String
    ReadOnly Property BrokerRoute() As String
    ReadOnly Property SymbolType() As enuSymbolType
    #End Region

    #Region "Symbol Specifications"
    ''' <summary>
    ''' TickSize, PriceFactor, Margin, Pip, Spread, Leverage and CurrencyRate are Double, while
    ''' TypicalPrice is Single, so arithmetic that mixes them widens to Double.
    ''' </summary>
    ReadOnly Property TickSize() As Double
    ReadOnly Property Commodity() As String
    ReadOnly Property PriceFactor() As Double
    ReadOnly Property Margin() As Double
    ReadOnly Property TypicalPrice() As Single
    ReadOnly Property FirstNoticeDate() As Date
    ReadOnly Property Pip() As Double
    ReadOnly Property Spread() As Double
    ReadOnly Property Leverage() As Double
    ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator
    ReadOnly Property CurrencyRate() As Double
    #End Region
    #End Region

    #Region "Symbol Information Read / Write Functions"
    #Region "Data Retrieval"
    #End Region

    ''' <summary>
    ''' Each value type has a Get/Set pair keyed by the field name string. FieldExists also takes an
    ''' enuFieldType, so a caller can test for a field of a given type before reading it.
    ''' </summary>
    Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean
    Function GetString(ByVal sField As String) As String
    Sub SetString(ByVal sField As String, ByVal sValue As String)
    Function GetLong(ByVal sField As String) As Integer
    Sub SetLong(ByVal sField As String, ByVal lValue As Integer)
    Function GetDouble(ByVal sField As String) As Double
    Sub SetDouble(ByVal sField As String, ByVal dValue As Double)
    ''' <summary>
    ''' GetDate and SetDate are the only field accessors that carry a bConfirm argument.
    ''' </summary>
    Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date
    Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date)
    Function GetBoolean(ByVal sField As String) As Boolean
    Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean)
    #End Region

    #Region "Symbol Repository Functions"
    Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean
    ''' <summary>
    ''' tDPSymbol is ByRef, so the lookup can fill the caller's tSymbol structure in addition to
    ''' returning an INSSymbol. bAddd is passed by value.
    ''' </summary>
    Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean) As INSSymbol
    #End Region

End Interface
