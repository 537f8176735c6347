' Declares a keyed collection reachable by position or by key.
Imports System.Runtime.InteropServices

<Guid("0ED58F66-2C24-4456-9B3E-94FAF07C600C")> Public Interface INSCollection
	ReadOnly Property Count() As Integer
	Sub Add(ByVal oKey As Object, ByVal oValue As Object)
	Sub Clear()
	Function Contains(ByVal oValue As Object) As Boolean
	''' <summary>
	''' Item and Remove are overloaded on Integer and Object, so an Integer argument binds to the
	''' positional overload; an Integer key must be passed as Object to be found by key.
	''' </summary>
	Default Property Item(ByVal nIndex As Integer) As Object
	Default Property Item(ByVal oKey As Object) As Object
	ReadOnly Property Key(ByVal nIndex As Integer) As Object
	Sub Remove(ByVal nIndex As Integer)
	Sub Remove(ByVal oKey As Object)
	Function IndexOfKey(ByVal oKey As Object) As Integer
	ReadOnly Property Values() As ICollection
	ReadOnly Property Keys() As ICollection
End Interface
