Option Strict On
Option Explicit On

Imports VTBase70

''' <summary>
''' What the symbol lists read of a symbol beyond its key: its name, its sector, group and subgroup
''' (the symbols database holds none of these three, so they stay empty), and the conversion to and
''' from the data-package manager's tSymbol.
''' </summary>
Partial Public Structure TypeSymbol

    Public sName As String
    Public sSector As String
    Public sGroup As String
    Public sSubGroup As String

    Public Function ToOTSymbol() As tSymbol
        Dim tResult As tSymbol
        tResult.sSymbol = sSymbol
        tResult.sCountry = sCountry
        tResult.sExchange = sExchange
        tResult.nSymbolType = nType
        tResult.sName = sName
        tResult.sSector = sSector
        tResult.sGroup = sGroup
        tResult.sSubGroup = sSubGroup
        Return tResult
    End Function

    Public Sub FromOTSymbol(ByVal tSource As tSymbol)
        sSymbol = tSource.sSymbol
        sCountry = tSource.sCountry
        sExchange = tSource.sExchange
        nType = tSource.nSymbolType
        sName = tSource.sName
        sSector = tSource.sSector
        sGroup = tSource.sGroup
        sSubGroup = tSource.sSubGroup
    End Sub

End Structure
