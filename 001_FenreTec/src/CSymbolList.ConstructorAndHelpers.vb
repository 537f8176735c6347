Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' The rest of CSymbolList: making a list and the formatting its SQL and formula names use.
''' </summary>
Partial Public Class CSymbolList

    ''' <summary>
    ''' A list named sListName, of no type and with no ID yet: CSymbolListManager.AddList gives it
    ''' both.
    ''' </summary>
    Public Sub New(ByVal sListName As String)
        ListName = sListName
    End Sub

    ''' <summary>
    ''' A number as SQL and VBA formulas write it: "." before the decimals, no group separator.
    ''' </summary>
    Friend Shared Function NumericToUS(ByVal dValue As Double) As String
        Return dValue.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A list name as a VBA module name: every character that is not a letter, a digit or "_"
    ''' becomes "_". Example: "Price &gt; 10" gives "Price___10".
    ''' </summary>
    Private Shared Function MakeValidVBAFileName(ByVal sName As String) As String
        Return Regex.Replace(sName, "[^A-Za-z0-9_]", "_")
    End Function

End Class
