' Declares what a strategy block must provide: its identity and capabilities, settings that are
' loaded, saved, edited and deleted, an Analyze pass over a record range, and later answers to
' clicks, plots, stop queries and order queries. The analysis, click, plot and stop members share
' an INSDP, a periodicity/compression pair and a ByRef TypeAnalyzeSettings. Because that structure
' is ByRef, the callee can change it and the caller sees the change. The Guid attribute fixes the
' COM identity of the interface, so changing it breaks clients bound to the old value.
Option Explicit On

<System.Runtime.InteropServices.Guid("AB5943CD-A1C7-45C3-A5D4-10C0DD37855E")> Public Interface INSStrategyBlock

    #Region "Read-Only Properties"
    ''' <summary>
    ''' Name, Description and LongDescription are declared as functions rather than properties, so
    ''' an implementer must supply methods to match.
    ''' </summary>
    Function Name() As String
    ''' <summary>
    ''' UniqueID is the only writable member of this region. Plot, ClickTrack, GetCurrentStops and
    ''' GetParametersOfRightClickedItem also receive a unique id as a string argument.
    ''' </summary>
    Property UniqueID() As String
    ReadOnly Property Symbol() As String
    ReadOnly Property Timeframe() As Integer
    ReadOnly Property Dirty() As Boolean
    Function Description() As String
    Function LongDescription() As String
    ReadOnly Property HasVote() As Boolean
    ReadOnly Property HasTracks() As Boolean
    ReadOnly Property HasFilters() As Boolean
    ReadOnly Property AcceptsMultipleConnections() As Boolean
    ReadOnly Property Trainable() As enuAITrain
    ReadOnly Property SettingsDate() As Date
    #End Region

    #Region "Discipline Strategy Block Execution"
    ''' <summary>
    ''' LoadSettings has two overloads: this one takes only paths and a password, while the second
    ''' also receives an open DAO Database and an OleDbConnection.
    ''' </summary>
    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
    Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
    ''' <summary>
    ''' Returns a Boolean and receives a delegate of the DelegateAddStrategyMakerBlock type declared
    ''' in CStrategyBlockBase, which the implementation can invoke while editing.
    ''' </summary>
    Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
    Sub DeleteSettings(ByVal sPath As String)

    ''' <summary>
    ''' The anPeriodicity and anCompression arrays are ByRef, so the implementation can replace or
    ''' resize them and the caller sees the new arrays. nNumPCs is passed by value beside them.
    ''' </summary>
    Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
    ''' <summary>
    ''' oVotedSignals is ByRef, so Analyze can hand back a different INSVotingSignals object than
    ''' the one supplied. Read the variable after the call rather than keeping an earlier reference.
    ''' </summary>
    Sub Analyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByRef oVotedSignals As INSVotingSignals)

    Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
    Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)

    Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)

    Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo)
    ''' <summary>
    ''' The returned Single array comes with the ByRef bValidParams flag. Check the flag before
    ''' relying on the array's contents.
    ''' </summary>
    Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()

    Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
    ''' <summary>
    ''' Returns a Boolean and writes two dates, an advisor value, the sClosestStop string and
    ''' fClosestStopLevel through five ByRef outputs.
    ''' </summary>
    Function CurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As DateTime, ByRef dEntryDate As DateTime, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single) As Boolean

    #End Region

    #Region "Strategy Properties"
    ''' <summary>
    ''' MechanicalExits and NoOptimization take no arguments, so their answers come from the block's
    ''' own state rather than from per-call input.
    ''' </summary>
    Function MechanicalExits() As Boolean
    Function NoOptimization() As Boolean
    #End Region

End Interface
