' Callback receiving a fired fulcrum, with a Name identifying the receiver.
Imports System.Runtime.InteropServices

<Guid("B517D3DE-4955-4459-A633-BD2C65A84FBC")> Public Interface IFulcrumNotify
	ReadOnly Property Name() As String
	Sub FulcrumFired(ByVal oFulcrum As IFulcrum)
End Interface
