Imports System.Runtime.InteropServices

<Guid("CF876398-D609-422B-AD80-E8F95DD5644D")> _
Public Interface IAnalyzeManager
    Inherits IDisposable

    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)

End Interface
