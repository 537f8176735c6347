Option Strict On
Option Explicit On

''' <summary>
''' A symbol as the custom groups keep it: the symbol, its country, exchange and type.
''' </summary>
<Microsoft.VisualBasic.ComClass(CNSSymbolClassId, CNSSymbolInterfaceId, CNSSymbolEventID)> _
Public Class CNSSymbol

    Public Property Symbol As String = String.Empty
    Public Property Country As String = String.Empty
    Public Property Exchange As String = String.Empty
    Public Property SymbolType As VTBase70.enuSymbolType

End Class
