Imports System.Runtime.InteropServices

<Guid("4D0B57C9-70E2-4CC9-9CE2-F285EACE8766")> _
Public Interface IAlertNotify

    ReadOnly Property Name() As String
    Sub AlertFired(ByVal oAlert As IAlert)

End Interface
