Imports System.Runtime.InteropServices

<Guid("A192BBEA-93B4-403B-8374-FEDB03E0A23C")> _
Public Interface IAccountEventsNotify

    Sub AccountAdded(ByVal oAccount As IAccount)
    Sub AccountRemoved(ByVal oAccount As IAccount)
    Sub AccountUpdated(ByVal oAccount As IAccount)
    Sub AccountChanged(ByVal oAccount As IAccount)
    Sub AccountDefaultChanged(ByVal oAccount As IAccount)

    ReadOnly Property Name() As String

End Interface
