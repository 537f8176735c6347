Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <summary>
''' The GUID fixes this interface's COM identity. COM clients bind to the members in the order they
''' are declared, so renaming the GUID or reordering members breaks existing callers.
''' </summary>
<GuidAttribute("7D5CE261-2CFD-4352-A5F3-B4753DB0FDA9")> _
Public Interface IOptionsDataManager
    ''' <summary>
    ''' Read-only, so callers can check the flag but only the implementation sets it.
    ''' </summary>
    ReadOnly Property Busy() As Boolean

    ' Load the options data for the given symbol.
    Function LoadOptionable(ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType) As IOptionable

    ' Download and update the data for that symbol if data does not
    ' exists or if outdated.
    Function UpdateOptionable(ByVal sSymbol As String, _
                              ByVal sCountry As String, _
                              ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType, _
                              ByVal bChain As Boolean, _
                              ByVal bModeledData As Boolean) As Boolean

    ''' <summary>
    ''' Symbol-keyed counterpart of IOptionable.Sort. It takes the same price, comparer and force
    ''' flag, plus the symbol that selects which optionable is sorted.
    ''' </summary>
    Sub Sort(ByVal sSymbol As String, _
             ByVal fStock As Single, _
             ByVal oComparer As IComparer, ByVal bForceSort As Boolean)

    ' Start with the symbols database at sDatabasePath, and end.
    Sub Initialize(ByVal sDatabasePath As String)
    Sub Terminate()
End Interface
