Option Strict Off
Option Explicit On

''' <summary>
''' Base of the trading-system plug-ins, one of each made at start from the plug-in assemblies
''' (VTCore70.modSDK). A system adds its signals over a range of records through CreateSignals,
''' adds them again over every record and draws its lines through CreatePlot, and needs
''' WarmupPeriod records before its first signal. Its parameters and line settings are those of
''' CPlottableBase; the Systems menu lists it by ShortName, Name and MenuCategory.
''' </summary>
Public MustInherit Class CSystemBase
    Inherits CPlottableBase

    Private Const CLASS_PREFIX As String = "CSystem"

    ''' <summary>
    ''' The records needed before the first signal, for the highest values afMaxParm of the
    ''' parameters.
    ''' </summary>
    Public MustOverride Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

    Public MustOverride Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

    Public MustOverride Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

    ''' <summary>
    ''' The class name without its "CSystem" prefix: DCC for CSystemDCC.
    ''' </summary>
    Public Overridable ReadOnly Property ShortName() As String
        Get
            Dim sName As String = Me.GetType.Name
            If sName.StartsWith(CLASS_PREFIX) AndAlso sName.Length > CLASS_PREFIX.Length Then Return sName.Substring(CLASS_PREFIX.Length)
            Return sName
        End Get
    End Property

    Public Overridable ReadOnly Property Name() As String
        Get
            Return ShortName
        End Get
    End Property

    ''' <summary>
    ''' True for a system of the product that the Systems menu does not list.
    ''' </summary>
    Public Overridable ReadOnly Property Proprietary() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The menu category of the library descriptor (CLibraryBase) in the system's assembly, or
    ''' an empty string when the assembly has none; the Systems menu then files the system by the
    ''' first letter of its ShortName.
    ''' </summary>
    Public Overridable ReadOnly Property MenuCategory() As String
        Get
            For Each oType As Type In Me.GetType.Assembly.GetTypes
                If oType.IsSubclassOf(GetType(CLibraryBase)) AndAlso Not oType.IsAbstract Then
                    Return CType(Activator.CreateInstance(oType), CLibraryBase).MenuCategory
                End If
            Next
            Return String.Empty
        End Get
    End Property

End Class
