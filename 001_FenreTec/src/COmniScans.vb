Option Strict Off
Option Explicit On

''' <summary>
''' The server scans of the data service. The service can't be had here, and nothing calls a
''' member of it: the process library only holds a reference (VTProcess70.modMain.goOmniScans).
''' </summary>
<ComClass(COmniScansClassId, COmniScansInterfaceId)> _
Public Class COmniScans
End Class
