Option Strict On
Option Explicit On

''' <summary>
''' A symbol of the data folder: its symbol, country, exchange and type.
''' </summary>
Public Structure TypeSymbol
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nType As enuSymbolType

    ''' <summary>
    ''' A stock of no country and exchange.
    ''' </summary>
    Public Sub New(ByVal sSymbol As String)
        Me.New(sSymbol, String.Empty, String.Empty, enuSymbolType.enuSymbolTypeStock)
    End Sub

    Public Sub New(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
        Me.sSymbol = sSymbol
        Me.sCountry = sCountry
        Me.sExchange = sExchange
        Me.nType = nType
    End Sub
End Structure
