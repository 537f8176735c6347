' Declares a COM-identified named setup that exposes its column list and a Try-style lookup of a
' column by ordinal.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("2805AC06-A29C-4ebc-80BC-A28A07A678FB")> _
Public Interface IEasySetup
    ReadOnly Property Name() As String

    ReadOnly Property Columns() As IList(Of IEasySetupColumn)

    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean

End Interface
