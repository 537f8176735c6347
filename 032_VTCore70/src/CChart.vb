#If DEBUG Then
#Const LOG_DIAGNOSTIC_DATA = 0
#Const SUPPORT_HIGH_RES_TIMER = 0
#Const SUPPORT_HIGH_RES_TIMER_MMT = 0
#End If

Imports VT.Base
Imports VT.VV
Imports VTBase70
Imports VTGraphs70
Imports VTUtility70.modErrorHandler
Imports VTBase70.modOTError
Imports VTPatternEngine70
Imports VT.CAM
Imports VTUIControls70.CVTTaskGenerator
Imports VTUtility70
Imports VT.UI

<ComClass(CChart.ClassId, CChart.InterfaceId, CChart.EventsId)> _
Partial Public Class CChart
    Implements VTBase70.INSChart
    Implements VTBase70.IOTGraph
    Implements VTBase70.IOTDataNotify
    Implements VTBase70.IOTAnalyzeNotify
    Implements VTBase70.IOTPicture
    Implements VTBase70.IOTGraphManager
    Implements VTBase70.IOTGraphNotify
    Implements IDisposable
    ' NOTE: The GUID serves as the cls id of the ActiveX DLL
    Public Const ClassId As String = "377FC1B8-63FF-4F5F-BC95-9B9FA4BE9F69"
    ' NOTE: This interface id must always change whenever you add or remove members
    '  to this class - if the structure is different the interface will be different
    Public Const InterfaceId As String = "172E5511-EA46-40F7-BD4B-BED4E7543654"
    ''' <summary>
    ''' EventsId identifies the COM events interface. The ComClass attribute uses ClassId,
    ''' InterfaceId and this value to expose CChart to COM clients, so changing any of them changes
    ''' its COM identity.
    ''' </summary>
    Public Const EventsId As String = "DF11F9A6-396B-48A5-9DF1-B655EEA5BBDD"


End Class
