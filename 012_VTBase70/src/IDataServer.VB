Imports System.Runtime.InteropServices

<Guid("7F7DFED0-531A-49AC-A2EC-883CDB600476")> _
Public Interface IDataServer

    Property UIDetectorFeatureEnabled() As Boolean
End Interface
