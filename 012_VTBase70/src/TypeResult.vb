' Names an item and pairs it with a Single value array and a separate count field.
Imports System.Runtime.InteropServices

<Guid("A38CB4D3-8639-42EF-879D-F0F856164CF2")> _
Public Structure TypeResult
    Public sItem As String
    Public nNumValues As Integer
    Public afValues() As Single
End Structure
