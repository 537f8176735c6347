Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' A symbol's information: its key (symbol, country, exchange, type) and named fields (Start,
''' End, BTStart, TickSize, Commodity, ...). The exchange's trade period gives the tick size and
''' price modifier where no field sets them; the symbol manager keeps one field set a symbol, so
''' every CSymbol of a symbol sees the same fields. The fields that are timeframe columns of the
''' open profile's focus list are written to the symbol's row there too: at EndUpdate, or at once
''' when set outside an update.
''' </summary>
Public Class CSymbol
    Implements INSSymbol

    Private msSymbol As String = String.Empty
    Private msCountry As String = String.Empty
    Private msExchange As String = String.Empty
    Private mnSymbolType As enuSymbolType
    Private mcolFields As Generic.Dictionary(Of String, Object)
    Private mnUpdating As Integer
    Private ReadOnly mcolChanged As New Generic.List(Of String)

    ''' <summary>
    ''' Takes the key as given and binds this object to the field set the symbol manager holds for
    ''' that key, so setting the key again through Symbol or SymType moves the object to another
    ''' symbol's fields.
    ''' </summary>
    Public Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements INSSymbol.Initialize
        msSymbol = sSymbol
        msCountry = sCountry
        msExchange = sExchange
        mnSymbolType = nSymbolType
        ' The manager hands out one dictionary for each key, so two CSymbol objects made with the
        ' same key read and write the very same fields, and a change through one is seen at once
        ' by the other.
        mcolFields = goSymbolMgr.Fields(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    ''' <summary>
    ''' Makes a fresh, initialized CSymbol for the given key; nothing of this instance's own key or
    ''' pending changes passes to it.
    ''' </summary>
    Public Function GetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As INSSymbol Implements INSSymbol.GetSymbol
        Dim oSymbol As New CSymbol
        oSymbol.Initialize(sSymbol, sCountry, sExchange, nSymbolType)
        Return oSymbol
    End Function

    Public Sub Dispose() Implements INSSymbol.Dispose
        ' Only drops this object's link to the fields; the set itself stays in the manager, and
        ' the getters then fall back to their defaults because FieldOr and FieldExists test for
        ' Nothing.
        mcolFields = Nothing
    End Sub

    Public Sub BeginUpdate() Implements INSSymbol.BeginUpdate
        ' Updates nest: each BeginUpdate needs its own EndUpdate before the changed fields are
        ' written.
        mnUpdating += 1
    End Sub

    Public Sub EndUpdate() Implements INSSymbol.EndUpdate
        ' The counter never goes below zero, so an EndUpdate without a matching BeginUpdate leaves
        ' it at zero and still writes the pending fields.
        If mnUpdating > 0 Then mnUpdating -= 1
        If mnUpdating = 0 Then WriteFocusList()
    End Sub

#Region " Key "

    ''' <summary>
    ''' Settable where a CSymbol serves as search criteria (a group's members).
    ''' </summary>
    Public Property Symbol() As String Implements INSSymbol.Symbol
        Get
            Return msSymbol
        End Get
        Set(ByVal Value As String)
            ' Re-keys the object to the new symbol with the same country, exchange and type, which
            ' rebinds mcolFields to that symbol's field set.
            Initialize(Value, msCountry, msExchange, mnSymbolType)
        End Set
    End Property

    Public ReadOnly Property Country() As String Implements INSSymbol.Country
        Get
            Return msCountry
        End Get
    End Property

    Public ReadOnly Property Exchange() As String Implements INSSymbol.Exchange
        Get
            Return msExchange
        End Get
    End Property

    Public ReadOnly Property MainExchange() As String Implements INSSymbol.MainExchange
        Get
            ' FieldOr returns an Object; Option Strict Off lets it convert to String here and in
            ' the other getters of this region.
            Return FieldOr("MainExchange", msExchange)
        End Get
    End Property

    Public ReadOnly Property ExchangeAll() As String Implements INSSymbol.ExchangeAll
        Get
            Return FieldOr("ExchangeAll", msExchange)
        End Get
    End Property

    Public ReadOnly Property BrokerRoute() As String Implements INSSymbol.BrokerRoute
        Get
            Return FieldOr("BrokerRoute", String.Empty)
        End Get
    End Property

    Public ReadOnly Property SymbolType() As enuSymbolType Implements INSSymbol.SymbolType
        Get
            Return mnSymbolType
        End Get
    End Property

    Public Property SymType() As enuSymbolType
        Get
            Return mnSymbolType
        End Get
        Set(ByVal Value As enuSymbolType)
            Initialize(msSymbol, msCountry, msExchange, Value)
        End Set
    End Property

    ''' <summary>
    ''' The data folder of the symbol's store and the store's index: the program's data store.
    ''' </summary>
    Public ReadOnly Property PathName() As String
        Get
            Return FieldOr("PathName", String.Empty)
        End Get
    End Property

    Public ReadOnly Property PathIndex() As Short
        Get
            ' A missing PathIndex field gives 0.
            Return CShort(FieldOr("PathIndex", 0))
        End Get
    End Property

#End Region

#Region " Specifications "

    Public ReadOnly Property TickSize() As Double Implements INSSymbol.TickSize
        Get
            ' A TickSize field overrides the exchange value; only when the field is absent is the
            ' daily, one-bar trade period asked, and the reference it returns is freed again
            ' before the getter ends.
            If mcolFields IsNot Nothing AndAlso mcolFields.ContainsKey("TickSize") Then Return CDbl(mcolFields("TickSize"))
            Dim oTP As INSTradePeriodPC = goTradePeriodMgr.GetReference(msSymbol, msCountry, msExchange, enuPeriodicity.enuPeriodDaily, 1, enuNSTimeZone.enuTZInvalid, Nothing)
            TickSize = oTP.TickSize
            goTradePeriodMgr.FreeReference(oTP, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' The commodity of a future: its field, else the symbol.
    ''' </summary>
    Public ReadOnly Property Commodity() As String Implements INSSymbol.Commodity
        Get
            Return FieldOr("Commodity", msSymbol)
        End Get
    End Property

    Public ReadOnly Property PriceFactor() As Double Implements INSSymbol.PriceFactor
        Get
            Return CDbl(FieldOr("PriceFactor", 1))
        End Get
    End Property

    Public ReadOnly Property Margin() As Double Implements INSSymbol.Margin
        Get
            Return CDbl(FieldOr("Margin", 0))
        End Get
    End Property

    Public ReadOnly Property TypicalPrice() As Single Implements INSSymbol.TypicalPrice
        Get
            Return CSng(FieldOr("TypicalPrice", 0))
        End Get
    End Property

    Public ReadOnly Property FirstNoticeDate() As Date Implements INSSymbol.FirstNoticeDate
        Get
            Return CDate(FieldOr("FirstNoticeDate", Date.MinValue))
        End Get
    End Property

    Public ReadOnly Property Pip() As Double Implements INSSymbol.Pip
        Get
            Return CDbl(FieldOr("Pip", 0))
        End Get
    End Property

    Public ReadOnly Property Spread() As Double Implements INSSymbol.Spread
        Get
            Return CDbl(FieldOr("Spread", 0))
        End Get
    End Property

    Public ReadOnly Property Leverage() As Double Implements INSSymbol.Leverage
        Get
            Return CDbl(FieldOr("Leverage", 1))
        End Get
    End Property

    Public ReadOnly Property GlobalCurrencyIndicator() As enuGlobalCurrencyIndicator Implements INSSymbol.GlobalCurrencyIndicator
        Get
            Return CType(FieldOr("GlobalCurrencyIndicator", 0), enuGlobalCurrencyIndicator)
        End Get
    End Property

    Public ReadOnly Property CurrencyRate() As Double Implements INSSymbol.CurrencyRate
        Get
            Return CDbl(FieldOr("CurrencyRate", 1))
        End Get
    End Property

#End Region

#Region " Fields "

    Private Function FieldOr(ByVal sField As String, ByVal oDefault As Object) As Object
        Dim oValue As Object = Nothing
        ' A key stored with Nothing counts as missing, so the default is returned; for example
        ' GetDouble("Margin") on a symbol without that field gives 0.
        If mcolFields IsNot Nothing AndAlso mcolFields.TryGetValue(sField, oValue) AndAlso oValue IsNot Nothing Then Return oValue
        Return oDefault
    End Function

    Public Function FieldExists(ByVal sField As String, ByVal nType As enuFieldType) As Boolean Implements INSSymbol.FieldExists
        ' Tests only the presence of the name, compared without regard to case, whatever type the
        ' stored value has.
        Return mcolFields IsNot Nothing AndAlso mcolFields.ContainsKey(sField)
    End Function

    ''' <summary>
    ''' Sets a field; Nothing removes it.
    ''' </summary>
    Public Sub SetField(ByVal sField As String, ByVal oValue As Object)
        ' Removing a name that is not there does nothing, yet the name is still recorded below, so
        ' the write that follows sets that column to Null.
        If oValue Is Nothing Then mcolFields.Remove(sField) Else mcolFields(sField) = oValue
        ' Each name is recorded once however often it is set; the write reads the field's latest
        ' value, not the value it had when set.
        If Not mcolChanged.Contains(sField) Then mcolChanged.Add(sField)
        If mnUpdating = 0 Then WriteFocusList()
    End Sub

    ''' <summary>
    ''' Writes the fields set since the last write that are focus-list columns of the open profile
    ''' (goProfile.IsFocusListField) to the symbol's row of its FocusList table; a field removed
    ''' is written Null. A symbol with no row there is written nowhere.
    ''' </summary>
    Private Sub WriteFocusList()
        Dim sNativeInfo As String = String.Empty
        Try
            Dim asFields As New Generic.List(Of String)
            Dim sParameters As String = "PARAMETERS parSymbol Text ( 255 ), parCountry Text ( 255 ), parExchange Text ( 255 ), parType Long"
            Dim sSet As String = String.Empty
            Dim qdf As dao.QueryDef

            If Not goProfile Is Nothing AndAlso Not goGlobals.gdbProfile Is Nothing Then
                For Each sField As String In mcolChanged
                    If goProfile.IsFocusListField(sField) Then asFields.Add(sField)
                Next sField
            End If
            ' The list is emptied even when no profile is open or a name is not a focus-list
            ' column, so those changes are dropped and never written later.
            mcolChanged.Clear()
            If asFields.Count = 0 Then Exit Sub

            For j As Integer = 0 To asFields.Count - 1
                ' Builds one typed parameter for each field; for example a Date Start and a Double
                ' TickSize give ", p0 DateTime, p1 Double" and the SET list "[Start] = p0,
                ' [TickSize] = p1". A removed field has no value, so it is declared Long and
                ' passed as Null.
                sParameters &= ", p" & j & " " & JetType(FieldOr(asFields(j), Nothing))
                sSet &= If(j = 0, "", ", ") & "[" & asFields(j) & "] = p" & j
            Next j
            ' The values reach the UPDATE only as parameters; the field names go into the SQL text
            ' itself, inside brackets.
            qdf = goGlobals.gdbProfile.CreateQueryDef("", sParameters & "; UPDATE [FocusList] SET " & sSet _
                & " WHERE [Symbol] = parSymbol AND [Country] = parCountry AND [ExchangeName] = parExchange AND [Type] = parType")
            qdf.Parameters("parSymbol").Value = msSymbol
            qdf.Parameters("parCountry").Value = msCountry
            qdf.Parameters("parExchange").Value = msExchange
            ' The Type column is matched as a Long, so the enum is passed as its integer value.
            qdf.Parameters("parType").Value = CInt(mnSymbolType)
            For j As Integer = 0 To asFields.Count - 1
                qdf.Parameters("p" & j).Value = FieldOr(asFields(j), Nothing)
            Next j
            ' With dbFailOnError a failing update raises an error instead of passing silently; an
            ' UPDATE that matches no row changes nothing and raises nothing.
            qdf.Execute(dao.RecordsetOptionEnum.dbFailOnError)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The Jet type of a query parameter taking oValue.
    ''' </summary>
    Private Shared Function JetType(ByVal oValue As Object) As String
        If TypeOf oValue Is String Then Return "Text ( 255 )"
        If TypeOf oValue Is Double OrElse TypeOf oValue Is Single Then Return "Double"
        If TypeOf oValue Is Date Then Return "DateTime"
        ' Integer, Boolean and Nothing all end here, so a removed field or a Boolean is declared
        ' Long.
        Return "Long"
    End Function

    Public Function GetString(ByVal sField As String) As String Implements INSSymbol.GetString
        ' A stored non-string value is converted with CStr, so a Double 0.25 comes back as its
        ' text.
        Return CStr(FieldOr(sField, String.Empty))
    End Function

    Public Sub SetString(ByVal sField As String, ByVal sValue As String) Implements INSSymbol.SetString
        SetField(sField, sValue)
    End Sub

    Public Function GetLong(ByVal sField As String) As Integer Implements INSSymbol.GetLong
        ' CInt rounds a stored fraction to the nearest even integer at .5, so 2.5 gives 2 and 3.5
        ' gives 4.
        Return CInt(FieldOr(sField, 0))
    End Function

    Public Sub SetLong(ByVal sField As String, ByVal lValue As Integer) Implements INSSymbol.SetLong
        SetField(sField, lValue)
    End Sub

    Public Function GetDouble(ByVal sField As String) As Double Implements INSSymbol.GetDouble
        Return CDbl(FieldOr(sField, 0))
    End Function

    Public Sub SetDouble(ByVal sField As String, ByVal dValue As Double) Implements INSSymbol.SetDouble
        SetField(sField, dValue)
    End Sub

    Public Function GetDate(ByVal sField As String, ByVal bConfirm As Boolean) As Date Implements INSSymbol.GetDate
        ' A missing date gives Date.MinValue.
        Return CDate(FieldOr(sField, Date.MinValue))
    End Function

    Public Sub SetDate(ByVal sField As String, ByVal bConfirm As Boolean, ByVal dValue As Date) Implements INSSymbol.SetDate
        SetField(sField, dValue)
    End Sub

    Public Function GetBoolean(ByVal sField As String) As Boolean Implements INSSymbol.GetBoolean
        ' A missing field gives False; a stored number gives True unless it is zero.
        Return CBool(FieldOr(sField, False))
    End Function

    Public Sub SetBoolean(ByVal sField As String, ByVal bValue As Boolean) Implements INSSymbol.SetBoolean
        SetField(sField, bValue)
    End Sub

#End Region

#Region " Repository "

    ''' <summary>
    ''' Whether the symbol is in the focus list: its data is held by the data server.
    ''' </summary>
    Public Function SymbolExistsInFL(ByVal sSymbol As String, ByVal bAdd As Boolean) As Boolean Implements INSSymbol.SymbolExistsInFL
        ' The key checked joins the symbol passed in with this object's country, exchange and
        ' type; without a data server the answer is False.
        Return goDataServer IsNot Nothing AndAlso goDataServer.Exists(sSymbol, msCountry, msExchange, mnSymbolType)
    End Function

    ''' <summary>
    ''' The symbol that confirms this one: the symbol itself, its key in tDPSymbol.
    ''' </summary>
    Public Function GetConfirmSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal bAddd As Boolean) As INSSymbol Implements INSSymbol.GetConfirmSymbol
        ' The ByRef structure is filled with exactly the key passed in, so the caller gets the key
        ' and the matching CSymbol in the same call.
        tDPSymbol.sSymbol = sSymbol
        tDPSymbol.sCountry = sCountry
        tDPSymbol.sExchange = sExchange
        tDPSymbol.nSymbolType = nSymbolType
        Return GetSymbol(sSymbol, sCountry, sExchange, nSymbolType)
    End Function

#End Region

End Class

''' <summary>
''' The symbols' field sets, one a symbol key, shared by the CSymbol objects of a symbol.
''' </summary>
Public Class CSymbolMgr

    ''' <summary>
    ''' Keys compare without regard to case, so "ibm|us|nyse|2" and "IBM|US|NYSE|2" share one field
    ''' set.
    ''' </summary>
    Private ReadOnly mcolSymbols As New Generic.Dictionary(Of String, Generic.Dictionary(Of String, Object))(StringComparer.OrdinalIgnoreCase)

    Friend Function Fields(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Generic.Dictionary(Of String, Object)
        ' The four parts are joined with "|"; for example symbol IBM, country US, exchange NYSE
        ' and a type whose value is 2 give "IBM|US|NYSE|2".
        Dim sKey As String = sSymbol & "|" & sCountry & "|" & sExchange & "|" & CInt(nSymbolType)
        ' The lock makes the test and the add one step, so callers on several threads asking for a
        ' new key at the same moment all get the same dictionary.
        SyncLock mcolSymbols
            ' Each new field set also compares its names without regard to case, so "ticksize" and
            ' "TickSize" are one field.
            If Not mcolSymbols.ContainsKey(sKey) Then mcolSymbols.Add(sKey, New Generic.Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase))
            Return mcolSymbols(sKey)
        End SyncLock
    End Function

End Class
