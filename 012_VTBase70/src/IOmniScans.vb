Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System

''' <summary>
''' COM identity of the scan interface. Both SQL builders take a DAO.Database, so callers need a DAO
''' reference.
''' </summary>
<GuidAttribute("2A048A4D-4490-4776-9D6C-879CE887E3AE")> _
Public Interface IOmniScans

    ' Returns Monthly, Weekly and EOD RT Symbols and EOD Historical Symbols
    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String

    ' Returns all omniscan managed lists
    Function GetScanListsAnalyzedSQL(ByVal dbProfile As DAO.Database) As String


    ' Returns all positions
    Function GetPositionsAnalyzedSQL() As String

    'Returns a besicly and-ed sql filter of symbols found in the given list.
    Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String

    ' Returns true if all the ETF data is ready for access
    ReadOnly Property ETFDataReady() As Boolean

    ' Returns a list of all the ETF families
    Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer

    ' Returns a list of all the ETF itemized categories for all ETF families
    Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer
End Interface
