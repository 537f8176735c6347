' Declares the COM contract for making the profile at sProfilePath the current world, with
' bForceReload requesting a reload.
Imports System.Runtime.InteropServices

<Guid("8637370F-C398-4327-8F16-394BBB464F99")> _
Public Interface IWorldManager
    '***************************************************************************************
    'Methods
    Sub SetCurrentWorld(ByVal sProfilePath As String, ByVal bForceReload As Boolean)
End Interface
