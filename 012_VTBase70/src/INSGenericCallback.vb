' Callback with one method that receives an integer identifier.
Imports System.Runtime.InteropServices

<Guid("2E48C0E6-74C8-4282-B129-FE50C0FB5366")> Public Interface INSGenericCallback
	Sub MyCallback(ByVal nID As Integer)
End Interface
