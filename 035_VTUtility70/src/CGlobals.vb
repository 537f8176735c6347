' Holds the program's shared settings, service objects and build constants behind one COM-visible
' object. It also decides which clock and which bar rule the program should use at a given moment.
' Most properties read and write private fields of this instance. Several others forward straight
' to modUtilityMain or to other variables that are not fields of this class, so a write through
' them is seen by every holder of those variables. Every property getter runs inside a Try whose
' Catch is guarded by modOTError.FilterNativeException and logs through modOTError.LogError;
' setters have no such guard. OT_Now and UseLastBarOfData both branch on GetTestingEnvironment,
' which ranks lab mode, game mode and test profiles, and all three read their inputs through
' goGlobals and goProfile rather than through Me.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' The first GUID is the COM class identity and the second the interface identity; registered COM
''' clients bind to them, so they must stay unchanged. ComClass builds the COM interface from the
''' public members below, so renaming or removing a public property changes what those clients can
''' call by name.
''' </summary>
<ComClass("DA3835B1-E286-4D5B-868E-21940E6E9B38", "792FAB67-EAAB-4BB0-9A8F-A0A99E932E59")> Public Class CGlobals
#Region "Constants"

    ''' <summary>
    ''' The three list IDs are returned as text, not numbers: "1" here, "0" for
    ''' STATIC_SYMBOLS_LIST_ID and "2" for POSITIONS_LIST_ID. They are distinct, so code that tells
    ''' lists apart by these strings depends on them staying unique.
    ''' </summary>
    Public ReadOnly Property ALL_ANALYZED_LIST_ID() As String
        Get
            ' The same preamble opens every getter and function here. sNativeInfo goes to
            ' FilterNativeException together with Marshal.GetExceptionPointers, and its text is
            ' later appended to the logged stack trace under its own heading. Starting it empty
            ' means the log line is still built from a string if the filter adds nothing.
            Dim sNativeInfo As String = String.Empty
            ' The When clause is evaluated before the stack unwinds, which is why the exception
            ' pointers can still be read inside it. If the filter returns False, the Catch is
            ' skipped and the exception goes on to the caller.
            Try
                ' Assigning to the property name sets the return value. If the Catch runs instead,
                ' the getter ends normally with whatever was assigned so far, Nothing for a
                ' String, 0 for a number, False for a Boolean, because the exception is logged and
                ' not rethrown.
                ALL_ANALYZED_LIST_ID = "1"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Fixed at "0"; it is the one list ID that equals the Integer default, so a caller converting
    ''' it to a number cannot tell it from a getter that fell into the Catch.
    ''' </summary>
    Public ReadOnly Property STATIC_SYMBOLS_LIST_ID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                STATIC_SYMBOLS_LIST_ID = "0"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Fixed at "2"; like the other two IDs it has no setter, so changing the value means editing
    ''' this literal.
    ''' </summary>
    Public ReadOnly Property POSITIONS_LIST_ID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                POSITIONS_LIST_ID = "2"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
#End Region

#Region "Private members"
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' private members
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private mnMode As VTBase70.enuMode
    ''' <summary>
    ''' Every field below starts at its type's default: 0, False, Nothing, or the minimum Date. This
    ''' class assigns none of them itself, so each stays at that default until some caller uses the
    ''' matching setter.
    ''' </summary>
    Private mnLimitBarsDaily As Integer
    ''' <summary>
    ''' When True, GetTestingEnvironment reports the lab environment ahead of any mode check. This
    ''' makes OT_Now return mdLabMarketDate and UseLastBarOfData return False. It is read as
    ''' goGlobals.LabModeBegin, so only the instance held in goGlobals has this effect.
    ''' </summary>
    Private mbLabModeBegin As Boolean
    Private mbEazyViewEnabled As Boolean
    Private mbSetupColumnPresent As Boolean
    Private mbAllSessions As Boolean
    ''' <summary>
    ''' Returned unchanged by OT_Now as the current time when Mode is GAME_MODE and lab mode is off.
    ''' </summary>
    Private mdGameMarketDate As Date
    ''' <summary>
    ''' Returned unchanged by OT_Now while lab mode is on, whatever Mode holds.
    ''' </summary>
    Private mdLabMarketDate As Date
    ''' <summary>
    ''' Only a string exposed as ConfigDatabasePath. Nothing in this class opens mdbConfig from it,
    ''' so the path and the open database can differ if callers set them separately.
    ''' </summary>
    Private msConfigDatabase As String
    Private mbGroupTrader As Boolean
    ''' <summary>
    ''' Shared by goIni and goIniVB6, so both properties read and write this one object.
    ''' </summary>
    Private moIni As CIni
    ''' <summary>
    ''' The three DAO databases are held by reference only. This class never opens or closes them,
    ''' so whoever assigns one keeps charge of its lifetime.
    ''' </summary>
    Private mdbProfile As DAO.Database
    Private mdbConfig As DAO.Database
    Private mdbSymbols As DAO.Database
    Private msSymbolDir As String
    ''' <summary>
    ''' mbExit and mbExitStarted are independent: setting one never changes the other, so code that
    ''' needs both states must set both.
    ''' </summary>
    Private mbExit As Boolean
    Private mbExitStarted As Boolean
    Private mnGraphMode As enuPCDGraphMode
    Private msChartTemplate As String
    ''' <summary>
    ''' The module objects are held as VTBase70 interface references. Any object implementing the
    ''' interface can be assigned, and each is Nothing until set.
    ''' </summary>
    Private moSeasonality As VTBase70.ISeasonalityModuleBase
    Private moMoneyZone As VTBase70.IMoneyZoneModuleBase
    ''' <summary>
    ''' Handed out by reference through gcolProfiles. Callers that add or remove entries change this
    ''' shared collection directly. As a SortedList it keeps entries ordered by key and rejects a
    ''' duplicate key on Add.
    ''' </summary>
    Private mcolProfiles As SortedList
    Private moPairTrader As IPairTraderModuleBase
    Private mbLabShowPatterns As Boolean
    Private mbLabmodeDump As Boolean
    ''' <summary>
    ''' The lab start and end dates are independent of mdLabMarketDate; OT_Now reads neither of
    ''' them.
    ''' </summary>
    Private mdLabModeStartDate As Date
    Private mdLabModeEndDataDate As Date
    Private mbLabModePatternStats As Boolean
    Private mbOmniScans As Boolean
    Private mbOnDemand As Boolean
    ''' <summary>
    ''' Together with mnMainCompression, this selects the trade-period object OT_Now uses when it
    ''' converts a fixed profile market date.
    ''' </summary>
    Private mnMainPeriodicity As VTBase70.enuPeriodicity
    Private mnMainCompression As Short
    Private mbGeometryServer As Boolean
    ''' <summary>
    ''' Raw value as last set. BatchDownload can report False even while this holds True; see its
    ''' getter.
    ''' </summary>
    Private mbBatchDownload As Boolean
    ''' <summary>
    ''' Three separate INSLoadSave slots with no link between them; setting one leaves the other two
    ''' as they were.
    ''' </summary>
    Private moLoadSave As VTBase70.INSLoadSave
    Private moLSNSData As VTBase70.INSLoadSave
    Private moLSCSVData As VTBase70.INSLoadSave
    Private mbTraceData As Boolean
    Private mbBypassDataFilter As Boolean
    Private mnChartSpeed As VTBase70.enuChartSpeed
    Private mbDebugStats As Boolean
    ''' <summary>
    ''' Count and total-time fields come in pairs. Each is plain storage, and nothing here updates a
    ''' count together with its total.
    ''' </summary>
    Private mnNumRunsSignals As Integer
    Private mdTotalTimeSignals As Double
    Private mnNumRunsPatterns As Integer
    Private mdTotalTimePatterns As Double
    Private mnNumUpdatesFL As Integer
    Private mdTotalTimeUpdateFL As Double
    Private mnNumUpdatesPS As Integer
    Private mdTotalTimeUpdatePS As Double
    Private mnNumAnalysis As Integer
    Private mdTotalTimeAnalysis As Double
    ''' <summary>
    ''' Exposed only through read-only properties, so outside callers cannot change either value
    ''' through this class.
    ''' </summary>
    Private mbSWLiveInstalled As Boolean
    Private msSWLivePath As String
    Private moUtility As CUtility
    ''' <summary>
    ''' Held as the enum value; the class does not check that the value is one the enum defines.
    ''' </summary>
    Private mnBadTicksFilter As VTBase70.enuBadTicksFilter
    ''' <summary>
    ''' The three adjustment flags are independent Booleans, each False until set.
    ''' </summary>
    Private mbOmniDataSplitsAdjustment As Boolean
    Private mbOmniDataDividendsAdjustment As Boolean
    Private mbOmniDataDistributionsAdjustment As Boolean

#End Region
#Region "New functions"

    ''' <summary>
    ''' Read through goGlobals by GetTestingEnvironment. GAME_MODE selects the game clock;
    ''' EOD_PROFILE_MODE or INTRADAY_PROFILE_MODE lets the loaded profile decide; any other value
    ''' falls back to the default environment.
    ''' </summary>
    Public Property Mode() As VTBase70.enuMode
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Mode = mnMode
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.enuMode)
            ' Setters store the value as given, with no check and no Try block, so an exception
            ' here goes straight to the caller.
            mnMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps a data source name to a one-letter code by a case-insensitive prefix test under the
    ''' current culture, and the first branch that matches wins. For example, "Worden TC2000" gives
    ''' "W" and "csv import" gives "V". "CSI" and "CSV" never clash, because they differ at the
    ''' third letter.
    ''' </summary>
    Public Function GetDataSourceFormat(ByVal sDataSource As String) As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' StartsWith on a Nothing argument throws NullReferenceException inside the Try.
            ' Whether that is logged or reaches the caller depends on the filter; if it is logged,
            ' the function returns Nothing.
            If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "B"
            ElseIf sDataSource.StartsWith("Metastock", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "M"
            ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "A"
            ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "W"
            ElseIf sDataSource.StartsWith("CSI", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "C"
            ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceFormat = "V"
            Else
                ' Unmatched names, including an empty string, get an empty code rather than an
                ' error.
                GetDataSourceFormat = ""
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same prefix tests as GetDataSourceFormat but covers only four sources. Names
    ''' starting with Metastock or CSI, which do get a format letter, fall through to an empty path
    ''' here.
    ''' </summary>
    Public Function GetDataSourcePath(ByVal sDataSource As String) As String
        Dim sNativeInfo As String = String.Empty
        Try
            If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourcePath = "OMNIDATA"
            ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourcePath = "AIQ 32"
            ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourcePath = "TC2000 V4"
            ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourcePath = "CSV"
            Else
                ' Unmatched names return an empty string, which is also what the earlier branches
                ' would leave if none had run.
                GetDataSourcePath = ""
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same four prefixes as GetDataSourcePath and returns a fixed number per source:
    ''' "AIQ" gives 1002, "omni" gives 1010, "Worden" 1001 and "CSV" 1003.
    ''' </summary>
    Public Function GetDataSourceID(ByVal sDataSource As String) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            If sDataSource.StartsWith("omni", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceID = 1010
            ElseIf sDataSource.StartsWith("AIQ", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceID = 1002
            ElseIf sDataSource.StartsWith("Worden", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceID = 1001
            ElseIf sDataSource.StartsWith("CSV", StringComparison.CurrentCultureIgnoreCase) Then
                GetDataSourceID = 1003
            Else
                ' No match returns 0. That is also the Integer default returned when the Catch
                ' path runs, so a caller cannot tell an unknown name from a logged failure.
                GetDataSourceID = 0
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region
#Region "Properties"
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' public properties
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Property LimitBarsDaily() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LimitBarsDaily = mnLimitBarsDaily
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' Any Integer is stored, including 0 and negative values; this class applies no range
            ' check.
            mnLimitBarsDaily = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain storage: the getter returns exactly the enum value the setter last stored.
    ''' </summary>
    Public Property ChartSpeed() As VTBase70.enuChartSpeed
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ChartSpeed = mnChartSpeed
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.enuChartSpeed)
            mnChartSpeed = Value
        End Set
    End Property

    ''' <summary>
    ''' Highest-priority input to GetTestingEnvironment. While it is True, the lab clock and
    ''' UseLastBarOfData = False apply regardless of Mode or the loaded profile.
    ''' </summary>
    Public Property LabModeBegin() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LabModeBegin = mbLabModeBegin
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLabModeBegin = Value
        End Set
    End Property

    Public Property EazyViewEnabled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                EazyViewEnabled = mbEazyViewEnabled
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbEazyViewEnabled = Value
        End Set
    End Property

    Public Property SetupColumnPresent() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SetupColumnPresent = mbSetupColumnPresent
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbSetupColumnPresent = Value
        End Set
    End Property

    Public Property AllSessions() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AllSessions = mbAllSessions
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbAllSessions = Value
        End Set
    End Property

    ''' <summary>
    ''' The property name and its field, mbOmniDataSplitsAdjustment, differ in spelling; code
    ''' searching for one name will not find the other.
    ''' </summary>
    Public Property OmniDataSplitAdjustment() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OmniDataSplitAdjustment = mbOmniDataSplitsAdjustment
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataSplitsAdjustment = Value
        End Set
    End Property

    Public Property OmniDataDividendsAdjustment() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OmniDataDividendsAdjustment = mbOmniDataDividendsAdjustment
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataDividendsAdjustment = Value
        End Set
    End Property

    Public Property OmniDataDistributionsAdjustment() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OmniDataDistributionsAdjustment = mbOmniDataDistributionsAdjustment
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOmniDataDistributionsAdjustment = Value
        End Set
    End Property

    Public Property BadTicksFilter() As VTBase70.enuBadTicksFilter
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                BadTicksFilter = mnBadTicksFilter
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.enuBadTicksFilter)
            mnBadTicksFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' OT_Now returns this date as is in game mode. It skips the midnight shift and the
    ''' trade-period conversion used for fixed profile dates.
    ''' </summary>
    Public Property GameMarketDate() As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                GameMarketDate = mdGameMarketDate
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdGameMarketDate = Value
        End Set
    End Property

    ''' <summary>
    ''' OT_Now returns this date as is in lab mode. Because OT_Now reads goGlobals.LabMarketDate,
    ''' setting it on any other CGlobals instance does not move the clock.
    ''' </summary>
    Public Property LabMarketDate() As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LabMarketDate = mdLabMarketDate
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLabMarketDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Storing a new path here does not reopen or replace gdbConfig; the two must be kept in step
    ''' by the caller.
    ''' </summary>
    Public Property ConfigDatabasePath() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ConfigDatabasePath = msConfigDatabase
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msConfigDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' gdbProfile, gdbConfig and gdbSymbols carry CLSCompliant(False), so they are not promised to
    ''' languages that require CLS compliance.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Property gdbProfile() As DAO.Database
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                gdbProfile = mdbProfile
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As DAO.Database)
            mdbProfile = Value
        End Set
    End Property

    <CLSCompliant(False)> _
    Public Property gdbConfig() As DAO.Database
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                gdbConfig = mdbConfig
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As DAO.Database)
            mdbConfig = Value
        End Set
    End Property

    Public Property GroupTrader() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                GroupTrader = mbGroupTrader
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbGroupTrader = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes mbExit only; ExitStarted keeps its own value.
    ''' </summary>
    Public Property gbExit() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                gbExit = mbExit
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbExit = Value
        End Set
    End Property
    ''' <summary>
    ''' A separate flag from gbExit; nothing in this class sets it as a side effect of any other
    ''' property.
    ''' </summary>
    Public Property ExitStarted() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ExitStarted = mbExitStarted
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbExitStarted = Value
        End Set
    End Property

    Public Property LabShowPatterns() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LabShowPatterns = mbLabShowPatterns
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLabShowPatterns = Value
        End Set
    End Property

    Public Property LabmodeDump() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LabmodeDump = mbLabmodeDump
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLabmodeDump = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing the lab start date does not move the time OT_Now reports in lab mode; that comes
    ''' only from LabMarketDate.
    ''' </summary>
    Public Property LabModeStartDate() As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LabModeStartDate = mdLabModeStartDate
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLabModeStartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from LabModeStartDate. The class does not check that the end date falls
    ''' after the start date.
    ''' </summary>
    Public Property LabModeEndDataDate() As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LabModeEndDataDate = mdLabModeEndDataDate
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLabModeEndDataDate = Value
        End Set
    End Property

    Public Property LabModePatternStats() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                LabModePatternStats = mbLabModePatternStats
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLabModePatternStats = Value
        End Set
    End Property

    Public Property OmniScans() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OmniScans = mbOmniScans
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOmniScans = Value
        End Set
    End Property

    Public Property OnDemand() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                OnDemand = mbOnDemand
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOnDemand = Value
        End Set
    End Property

    ''' <summary>
    ''' With MainCompression, this forms the key passed to goTradePeriodMgr.Item in OT_Now. Both are
    ''' read on every fixed-date call, so changing either changes the trade date returned.
    ''' </summary>
    Public Property MainPeriodicity() As VTBase70.enuPeriodicity
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MainPeriodicity = mnMainPeriodicity
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.enuPeriodicity)
            mnMainPeriodicity = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a Short. Under Option Strict Off, assigning an Integer outside the Short range
    ''' raises an OverflowException at the call site, since the setter has no Try.
    ''' </summary>
    Public Property MainCompression() As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MainCompression = mnMainCompression
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Short)
            mnMainCompression = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from gdbSymbols; setting a new directory does not reopen that database.
    ''' </summary>
    Public Property SymbolDir() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SymbolDir = msSymbolDir
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msSymbolDir = Value
        End Set
    End Property

    ''' <summary>
    ''' Same DAO handling as gdbProfile: a reference is stored and handed back, and nothing here
    ''' opens or closes it.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Property gdbSymbols() As DAO.Database
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                gdbSymbols = mdbSymbols
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As DAO.Database)
            mdbSymbols = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the SortedList itself, so changes made by one caller are seen by every other caller
    ''' of this property.
    ''' </summary>
    Public Property gcolProfiles() As SortedList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                gcolProfiles = mcolProfiles
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As SortedList)
            mcolProfiles = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes goMouse itself, so this property and goMouse always hold the same CBusy.
    ''' Obsolete gives .NET callers a compiler warning; COM clients get no such warning.
    ''' </summary>
    <Obsolete("Use goMouse directly!")> _
    Public Property goMouseVB6() As CBusy
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goMouseVB6 = goMouse
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As CBusy)
            goMouse = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns moIni, the same object goIniVB6 exposes under its INSINI type.
    ''' </summary>
    Public Property goIni() As CIni
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goIni = moIni
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As CIni)
            moIni = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter converts the INSINI value to CIni implicitly under Option Strict Off. An object
    ''' that is not a CIni therefore fails with an InvalidCastException at assignment, outside any
    ''' Try.
    ''' </summary>
    <Obsolete("Please use goIni / CIni")> _
    Public Property goIniVB6() As INSINI
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goIniVB6 = moIni
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As INSINI)
            moIni = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds whatever implementation was last assigned; Nothing means no seasonality module has
    ''' been set.
    ''' </summary>
    Public Property goSeasonalityModule() As VTBase70.ISeasonalityModuleBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goSeasonalityModule = moSeasonality
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.ISeasonalityModuleBase)
            moSeasonality = Value
        End Set
    End Property

    Public Property goMoneyZoneModule() As VTBase70.IMoneyZoneModuleBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goMoneyZoneModule = moMoneyZone
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.IMoneyZoneModuleBase)
            moMoneyZone = Value
        End Set
    End Property

    Public Property goPairTraderModule() As VTBase70.IPairTraderModuleBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goPairTraderModule = moPairTrader
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.IPairTraderModuleBase)
            moPairTrader = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds no state of its own: get and set go straight to modUtilityMain.goOmniDataDownload.
    ''' Since a module's variables are shared, every CGlobals instance sees the same object.
    ''' </summary>
    Public Property goOmniDataDownload() As VTBase70.IOmniDataDownload
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goOmniDataDownload = modUtilityMain.goOmniDataDownload
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.IOmniDataDownload)
            modUtilityMain.goOmniDataDownload = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to modUtilityMain.goOmniDataBatchDownload, so it is shared in the same way as
    ''' goOmniDataDownload.
    ''' </summary>
    Public Property goOmniDataBatchDownload() As VTBase70.IOmniDataBatchDownload
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goOmniDataBatchDownload = modUtilityMain.goOmniDataBatchDownload
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.IOmniDataBatchDownload)
            modUtilityMain.goOmniDataBatchDownload = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to modUtilityMain.goOptionsDataManager; setting it here replaces the object for all
    ''' users of that module variable.
    ''' </summary>
    Public Property goOptionsDataManager() As VTBase70.IOptionsDataManager
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goOptionsDataManager = modUtilityMain.goOptionsDataManager
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.IOptionsDataManager)
            modUtilityMain.goOptionsDataManager = Value
        End Set
    End Property
    Public Property TraceData() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                TraceData = mbTraceData
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbTraceData = Value
        End Set
    End Property

    Public Property BypassDataFilter() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                BypassDataFilter = mbBypassDataFilter
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbBypassDataFilter = Value
        End Set
    End Property

    Public Property DebugStats() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                DebugStats = mbDebugStats
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbDebugStats = Value
        End Set
    End Property

    ''' <summary>
    ''' The count and time properties for signals, patterns, FL updates, PS updates and analysis are
    ''' plain storage. Callers update them by reading and writing back; nothing here keeps a count
    ''' and its total together.
    ''' </summary>
    Public Property NumRunsSignals() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                NumRunsSignals = mnNumRunsSignals
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumRunsSignals = Value
        End Set
    End Property

    Public Property TotalTimeSignals() As Double
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                TotalTimeSignals = mdTotalTimeSignals
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdTotalTimeSignals = Value
        End Set
    End Property

    Public Property NumRunsPatterns() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                NumRunsPatterns = mnNumRunsPatterns
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumRunsPatterns = Value
        End Set
    End Property

    Public Property TotalTimePatterns() As Double
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                TotalTimePatterns = mdTotalTimePatterns
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdTotalTimePatterns = Value
        End Set
    End Property

    Public Property NumUpdatesFL() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                NumUpdatesFL = mnNumUpdatesFL
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumUpdatesFL = Value
        End Set
    End Property

    Public Property TotalTimeUpdateFL() As Double
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                TotalTimeUpdateFL = mdTotalTimeUpdateFL
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdTotalTimeUpdateFL = Value
        End Set
    End Property

    Public Property NumUpdatesPS() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                NumUpdatesPS = mnNumUpdatesPS
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumUpdatesPS = Value
        End Set
    End Property

    Public Property TotalTimeUpdatePS() As Double
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                TotalTimeUpdatePS = mdTotalTimeUpdatePS
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdTotalTimeUpdatePS = Value
        End Set
    End Property

    Public Property NumAnalysis() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                NumAnalysis = mnNumAnalysis
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnNumAnalysis = Value
        End Set
    End Property

    Public Property TotalTimeAnalysis() As Double
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                TotalTimeAnalysis = mdTotalTimeAnalysis
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdTotalTimeAnalysis = Value
        End Set
    End Property

    ''' <summary>
    ''' When gnProfileInit equals BSCHART_INIT_TRUE, the stored flag is combined with
    ''' goProfile.IsEODProfile. For example, a stored True with IsEODProfile False reads back as
    ''' False. Until that condition holds, the stored flag comes back unchanged.
    ''' </summary>
    Public Property BatchDownload() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' goProfile is used only in this branch. If it is Nothing at this point, the
                ' NullReferenceException goes to the filter, and when caught the getter returns
                ' False.
                If gnProfileInit = BSCHART_INIT_TRUE Then
                    BatchDownload = (mbBatchDownload And goProfile.IsEODProfile)
                Else
                    BatchDownload = mbBatchDownload
                End If
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Stores the raw request. The profile check is applied on each read, so a later change
            ' of profile changes what the getter reports without any new assignment.
            mbBatchDownload = Value
        End Set
    End Property
    Public Property GeometryServer() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                GeometryServer = mbGeometryServer
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbGeometryServer = Value
        End Set
    End Property

    ''' <summary>
    ''' goLoadSave, goLSNSData and goLSCSVData each expose their own field; assigning one object to
    ''' several of them is possible but not required.
    ''' </summary>
    Public Property goLoadSave() As VTBase70.INSLoadSave
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goLoadSave = moLoadSave
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.INSLoadSave)
            moLoadSave = Value
        End Set
    End Property


    ''' <summary>
    ''' Independent of goLoadSave; it is Nothing until assigned.
    ''' </summary>
    Public Property goLSNSData() As VTBase70.INSLoadSave
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goLSNSData = moLSNSData
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.INSLoadSave)
            moLSNSData = Value
        End Set
    End Property


    ''' <summary>
    ''' Independent of the other two INSLoadSave properties; it is Nothing until assigned.
    ''' </summary>
    Public Property goLSCSVData() As VTBase70.INSLoadSave
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goLSCSVData = moLSCSVData
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.INSLoadSave)
            moLSCSVData = Value
        End Set
    End Property

    ''' <summary>
    ''' DISPLAY_VER "7.0", PRODUCT_MAJOR "7" and PRODUCT_DISPLAY_VER "70" describe one release in
    ''' three forms. Each is a separate literal, so changing one does not update the others.
    ''' </summary>
    Public ReadOnly Property DISPLAY_VER() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                DISPLAY_VER = "7.0"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property PRODUCT_MAJOR() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                PRODUCT_MAJOR = "7"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' A fixed drive-letter string, colon included, returned the same on every machine.
    ''' </summary>
    Public ReadOnly Property PRODUCT_DRIVE() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                PRODUCT_DRIVE = "V:"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' REVISION parses this with CInt. It must stay text that converts to an Integer, or REVISION's
    ''' getter throws into its filter.
    ''' </summary>
    Public ReadOnly Property PRODUCT_VERSION_RELEASE() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                PRODUCT_VERSION_RELEASE = "2"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property PRODUCT_DISPLAY_VER() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                PRODUCT_DISPLAY_VER = "70"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property REVISION_LETTER() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                REVISION_LETTER = "N"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Assigns the string "29" to an Integer result; Option Strict Off lets the conversion happen,
    ''' giving 29.
    ''' </summary>
    Public ReadOnly Property BUILD_NUMBER() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                BUILD_NUMBER = ("29")
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Packs release and build as release * 1000 + build: CInt("2") * 1000 + 29 = 2029. It uses its
    ''' own literal "29" rather than BUILD_NUMBER, so both must be edited together. A build of 1000
    ''' or more would overlap the next release, as release 2 build 1000 gives 3000, the same as
    ''' release 3 build 0.
    ''' </summary>
    Public ReadOnly Property REVISION() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                REVISION = (CInt(PRODUCT_VERSION_RELEASE) * 1000) + CInt("29")
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Always 0; it has no setter.
    ''' </summary>
    Public ReadOnly Property BUILD_OFFSET() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                BUILD_OFFSET = 0
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Fixed at EVALRELEASE for every caller; with no setter, the release type can be changed only
    ''' by editing this line.
    ''' </summary>
    Public ReadOnly Property RELEASE_TYPE() As VTBase70.enuReleaseType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                RELEASE_TYPE = VTBase70.enuReleaseType.EVALRELEASE
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Property GraphMode() As VTBase70.enuPCDGraphMode
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                GraphMode = mnGraphMode
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.enuPCDGraphMode)
            mnGraphMode = Value
        End Set
    End Property

    ''' <summary>
    ''' A template name kept as text. The class does not check that it refers to anything.
    ''' </summary>
    Public Property ChartTemplate() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ChartTemplate = msChartTemplate
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msChartTemplate = Value
        End Set
    End Property


    ''' <summary>
    ''' Backed by gbAutoTesting rather than a field declared in this class, so its value is not tied
    ''' to this instance.
    ''' </summary>
    Public Property AutoTesting() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AutoTesting = gbAutoTesting
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            gbAutoTesting = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by gnInternetTimeOut, not a field of this instance. No unit or range is enforced
    ''' here.
    ''' </summary>
    Public Property InternetTimeOut() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                InternetTimeOut = gnInternetTimeOut
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            gnInternetTimeOut = Value
        End Set
    End Property


    ''' <summary>
    ''' Holds a CUtility reference that callers assign; it is Nothing until then.
    ''' </summary>
    Public Property Utility() As CUtility
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Utility = moUtility
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As CUtility)
            moUtility = Value
        End Set
    End Property


    ''' <summary>
    ''' Forwards to modUtilityMain.goBrokerManager. Obsolete only warns .NET callers; the value is
    ''' still shared with every other user of that module variable.
    ''' </summary>
    <Obsolete(".Net should use goBrokerManager directly!")> _
    Public Property goBrokerManager() As VTBase70.IBrokerManager
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goBrokerManager = modUtilityMain.goBrokerManager
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.IBrokerManager)
            modUtilityMain.goBrokerManager = Value
        End Set
    End Property


    ''' <summary>
    ''' Forwards to modUtilityMain.goAlertManager, so reading it here and reading the module
    ''' variable give the same object.
    ''' </summary>
    <Obsolete(".Net should use goAlertManager directly!")> _
    Public Property goAlertManager() As VTBase70.IAlertManager
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goAlertManager = modUtilityMain.goAlertManager
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.IAlertManager)
            modUtilityMain.goAlertManager = Value
        End Set
    End Property


    ''' <summary>
    ''' Forwards to modUtilityMain.goMainWindow; a set here replaces the window reference for all
    ''' its users.
    ''' </summary>
    <Obsolete(".Net should use goMainWindow directly!")> _
    Public Property goMainWindow() As VTBase70.IWindowInfo
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                goMainWindow = modUtilityMain.goMainWindow
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As VTBase70.IWindowInfo)
            modUtilityMain.goMainWindow = Value
        End Set
    End Property


    ''' <summary>
    ''' Read-only: COM clients can fetch modUtilityMain.goEasySetupManager but cannot replace it
    ''' through this class.
    ''' </summary>
    <Obsolete("Intented for VB6 access only - .Net should use goMainWindow directly!")> _
    Public ReadOnly Property EasySetupsManagerVB6() As VTBase70.IEasySetupManager
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                EasySetupsManagerVB6 = modUtilityMain.goEasySetupManager
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' There is no setter, so code outside this class cannot change the value through this
    ''' property.
    ''' </summary>
    Public ReadOnly Property SWLiveInstalled() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SWLiveInstalled = mbSWLiveInstalled
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Read-only in the same way as SWLiveInstalled; it is Nothing until the field is set inside
    ''' the class.
    ''' </summary>
    Public ReadOnly Property SWLivePath() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SWLivePath = msSWLivePath
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Report error.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the time the program should treat as now. This is the lab or game market date, the
    ''' test profile's market date, or, by default, either the wall clock or a fixed profile date
    ''' passed through the trade-period manager. All branches read goGlobals and goProfile, so
    ''' calling this on another CGlobals instance still uses goGlobals' settings.
    ''' </summary>
    Public Function OT_Now() As Date
        Dim sNativeInfo As String = String.Empty
        Try
            ' GetTestingEnvironment is evaluated once per call, so the branch reflects the flags
            ' at that moment.
            Select Case GetTestingEnvironment()
                Case enuTestingEnvironment.enuTestingEnvironmentLab
                    ' Lab and game dates are returned without the midnight shift or trade-period
                    ' conversion used in the default fixed-date branch.
                    OT_Now = goGlobals.LabMarketDate
                Case enuTestingEnvironment.enuTestingEnvironmentGame
                    OT_Now = goGlobals.GameMarketDate
                Case enuTestingEnvironment.enuTestingEnvironmentTestProfile
                    ' goProfile cannot be Nothing here, because GetTestingEnvironment returns
                    ' TestProfile only after checking it. The market date is returned as stored.
                    OT_Now = goProfile.MarketDate
                Case enuTestingEnvironment.enuTestingEnvironmentDefault
                    ' The default environment also covers non-test profiles and every other mode,
                    ' so goProfile may be Nothing here and is checked.
                    If goProfile Is Nothing Then
                        OT_Now = Now
                    Else
                        ' Without a fixed market date, the wall clock is used even when a profile
                        ' is loaded.
                        If goProfile.FixedMarketDate Then
                            Dim dt As DateTime = goProfile.MarketDate
                            '' beginning of day...
                            If dt.TimeOfDay.Ticks = 0 Then
                                ' A date with no time part, exactly 00:00:00, is moved to 23:59 of
                                ' that same day before conversion. A value with any time part,
                                ' even one tick past midnight, is kept as it is.
                                dt = dt.AddMinutes(1439) ''1439 = 24*60 - 1
                            End If

                            ' The trade-period object is looked up by MainPeriodicity and
                            ' MainCompression on every call, and its MakeTradeDate result is what
                            ' the caller receives.
                            OT_Now = goTradePeriodMgr.Item(goGlobals.MainPeriodicity, goGlobals.MainCompression).MakeTradeDate(dt)
                        Else
                            OT_Now = Now
                        End If
                    End If
                Case Else
                    OT_Now = Now
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    ''' <summary>
    ''' True only for the default environment; lab, game and test-profile runs all get False. It
    ''' follows the same GetTestingEnvironment rules as OT_Now, so a fixed-date live profile still
    ''' gets True here.
    ''' </summary>
    Public Function UseLastBarOfData() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case GetTestingEnvironment()
                Case enuTestingEnvironment.enuTestingEnvironmentLab
                    UseLastBarOfData = False
                Case enuTestingEnvironment.enuTestingEnvironmentGame
                    UseLastBarOfData = False
                Case enuTestingEnvironment.enuTestingEnvironmentTestProfile
                    UseLastBarOfData = False
                Case enuTestingEnvironment.enuTestingEnvironmentDefault
                    UseLastBarOfData = True
                Case Else
                    UseLastBarOfData = True
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Report error.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' Check the current running condition, so that the program knows which TimeStamp to use
    Private Function GetTestingEnvironment() As enuTestingEnvironment
        '
        ' have to define the order here.  there is are differences if
        ' Decision Point (View Bar Marker) or Game Mode (EodProfile) has
        ' been chosen... if it has not chosen than other values can be
        ' returned
        '
        If goGlobals.LabModeBegin Then
            ' Checked first, so lab mode wins over everything else: with LabModeBegin True and
            ' Mode GAME_MODE, the result is Lab.
            GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentLab
        ElseIf (goGlobals.Mode = enuMode.GAME_MODE) Then
            ' Reached only when lab mode is off; game mode ignores the loaded profile entirely.
            GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentGame
        ElseIf ((goGlobals.Mode = enuMode.EOD_PROFILE_MODE Or goGlobals.Mode = enuMode.INTRADAY_PROFILE_MODE) And Not goProfile Is Nothing) Then
            ' Reached only for an EOD or intraday profile mode with a loaded profile. The And and
            ' Or above combine plain Booleans, so goProfile is not used before its Nothing test.
            If goProfile.ProfileMode = enuProfileMode.enuTest Then
                GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentTestProfile
            Else
                ' A profile whose ProfileMode is anything other than enuTest gets the default
                ' environment, where OT_Now may still use a fixed market date.
                GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentDefault
            End If
        Else
            ' Covers every other mode and a profile mode with no profile loaded.
            GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentDefault
        End If

    End Function
#End Region
#Region "New Enums"

    ''' <summary>
    ''' Private to this class, so only GetTestingEnvironment, OT_Now and UseLastBarOfData use it.
    ''' </summary>
    Private Enum enuTestingEnvironment
        ''' <summary>
        ''' Default is pinned to 0 and the others follow as 1, 2 and 3. Reordering the members would
        ''' change those implied numbers.
        ''' </summary>
        enuTestingEnvironmentDefault = 0
        enuTestingEnvironmentLab
        enuTestingEnvironmentGame
        enuTestingEnvironmentTestProfile
    End Enum
#End Region
End Class
