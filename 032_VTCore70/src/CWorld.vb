Option Strict Off
Option Explicit On

Imports VTBase70
Imports VTUtility70

''' <summary>
''' The world of the open profile: its name and mode (end-of-day, real-time or test), which the
''' symbols' data reads to know how to load. The profile's groups, periodicities and analysis
''' come with the profiles; until then their members log that they are not joined.
''' </summary>
Public Class CWorld
    Implements IWorld

    Private msName As String
    Private ReadOnly mnProfileMode As enuProfileMode
    Private ReadOnly mcolNotJoined As New Generic.HashSet(Of String)

    Public Sub New(ByVal sName As String, ByVal nProfileMode As enuProfileMode)
        msName = sName
        mnProfileMode = nProfileMode
    End Sub

    Public Property Name() As String Implements IWorld.Name
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    Public ReadOnly Property ProfileMode() As enuProfileMode Implements IWorld.ProfileMode
        Get
            Return mnProfileMode
        End Get
    End Property

    Public ReadOnly Property IsEODProfile() As Boolean Implements IWorld.IsEODProfile
        Get
            Return mnProfileMode = enuProfileMode.enuEOD
        End Get
    End Property

    Public ReadOnly Property IsRTProfile() As Boolean Implements IWorld.IsRTProfile
        Get
            Return mnProfileMode = enuProfileMode.enuRT
        End Get
    End Property

    Public ReadOnly Property IsTestProfile() As Boolean Implements IWorld.IsTestProfile
        Get
            Return mnProfileMode = enuProfileMode.enuTest
        End Get
    End Property

#Region " Not joined yet "

    Private Sub NotJoined(ByVal sMember As String)
        SyncLock mcolNotJoined
            If Not mcolNotJoined.Add(sMember) Then Exit Sub
        End SyncLock
        modOTError.Log("CWorld.{0}: not joined yet", sMember)
    End Sub

    Public ReadOnly Property MinPeriodicity() As enuPeriodicity Implements IWorld.MinPeriodicity
        Get
            NotJoined("MinPeriodicity")
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property MinCompression() As Short Implements IWorld.MinCompression
        Get
            NotJoined("MinCompression")
            Return Nothing
        End Get
    End Property

    Public Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean Implements IWorld.GetAnalyzeSettings
        NotJoined("GetAnalyzeSettings")
        Return Nothing
    End Function

    Public Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData Implements IWorld.GetRTDataGroup
        NotJoined("GetRTDataGroup")
        Return Nothing
    End Function

    Public Function GroupExists(ByVal sGroup As String) As Boolean Implements IWorld.GroupExists
        NotJoined("GroupExists")
        Return Nothing
    End Function

    Public Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements IWorld.PCAnalyzed
        NotJoined("PCAnalyzed")
        Return Nothing
    End Function

    Public ReadOnly Property NumPCS() As Integer Implements IWorld.NumPCS
        Get
            NotJoined("NumPCS")
            Return Nothing
        End Get
    End Property

    Public Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean) Implements IWorld.PCByIndex
        NotJoined("PCByIndex")
    End Sub

    Public Sub Transform() Implements IWorld.Transform
        NotJoined("Transform")
    End Sub

    Public Sub UpdateWorld(ByVal bForced As Boolean) Implements IWorld.UpdateWorld
        NotJoined("UpdateWorld")
    End Sub

    Public Sub UpdatePlots() Implements IWorld.UpdatePlots
        NotJoined("UpdatePlots")
    End Sub

    Public Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean Implements IWorld.FindSymbolEx
        NotJoined("FindSymbolEx")
        Return Nothing
    End Function

    Public Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IWorld.ClickVote
        NotJoined("ClickVote")
    End Sub

    Public Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IWorld.ResetDataLoadStatistics
        NotJoined("ResetDataLoadStatistics")
    End Sub

    Public Sub CheckSymbolsDataSource(ByVal sService As String) Implements IWorld.CheckSymbolsDataSource
        NotJoined("CheckSymbolsDataSource")
    End Sub

    Public Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.LoadGroupTraderSettings
        NotJoined("LoadGroupTraderSettings")
    End Sub

    Public Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings) Implements IWorld.SaveGroupTraderSettings
        NotJoined("SaveGroupTraderSettings")
    End Sub
#End Region

End Class
