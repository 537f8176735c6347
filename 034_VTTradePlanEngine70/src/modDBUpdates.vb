Option Compare Text
Option Strict Off
Option Explicit On
Imports System.IO
Imports VTBase70
Imports VTBrokerageUtility70.CDBUtils
Imports VTUtility70.modDBUtils
Imports VTBrokerageUtility70.CBinaryUtils


Partial Module modDBUpdates

#Region "Update Template Database"
    '	==========================================================
    '	Database Name:	modDBUpdates
    '	Module Name:	modDBUpdates
    '               Handles structure and content changes from build to build
    '	Date Created:	4/04/02
    ' Date Modified:  4/04/04
    '	Date Notes:
    '	    Used to convert a trade package database
    '           From a specified version to the current version during
    '           compile of an ITradePackage.
    '	==========================================================

    '	==========================================================
    '	Name:	UpgradeTemplateDB()
    '	Written:	4/04/02
    ' Modified: 11/25/03, 1/05/04 - Added 2007.1 PR2C, 1/14/04 - Added 2007.1 PR3A
    '	Parameters:	sTemplateName - Name of the trade plan template to
    '                       be upgraded. Data stored key by this name in the
    '                       database.
    '	Notes:		
    '	==========================================================
    Friend Sub UpgradeTemplateDB(ByVal oDatabase As dao.Database, _
                                ByVal oOTUtility As IOTUtility, _
                                ByVal sTemplateName As String)
        ' Only the step from 2007 PR2C to 2007 PR3A sets this, and it is passed to the 2007 PR3D
        ' step. A database that starts at 2007 PR3A or later reaches that step with False.
        Dim bAccountPRChange As Boolean
        Dim sVersion As String

        ' Make sure version table presents
        If (Not TableExists(oDatabase, "Version")) Then
            AddVersionTable(oDatabase)
        End If

        ' An empty string comes back when the Version table has no row or its Number is Null. An
        ' empty string matches none of the checks below, so nothing is upgraded and the stored
        ' version is left as it was.
        sVersion = GetVersionNumber(oDatabase)

        ' Already at the current version, so skip every step. Compare mode 1 is a text comparison,
        ' so letter case is ignored here.
        If StrComp(sVersion, "2010 PR3L", 1) = 0 Then
            Return
        End If

        ' Each update takes sVersion ByRef and sets it to the version it produces. The next If
        ' then matches, so one call runs every later step in turn, e.g. "2006" -> "2006 PR5A" ->
        ' "2006 PR5D" -> ... -> "2010 PR3L". New steps must keep this ascending order and go after
        ' the last check.
        If StrComp(sVersion, "2006") = 0 Then
            UpdateTemplate5A(oDatabase, oOTUtility, sVersion)
        End If

        If StrComp(sVersion, "2006 PR5A") = 0 Then
            UpdateTemplate5D(oDatabase, oOTUtility, sVersion)
        End If

        If StrComp(sVersion, "2006 PR5D") = 0 Then
            UpdateTemplate5K(oDatabase, oOTUtility, sVersion)
        End If

        If StrComp(sVersion, "2006 PR5K") = 0 Then
            UpdateTemplate20072C(oDatabase, oOTUtility, sVersion)
        End If

        If StrComp(sVersion, "2007 PR2C") = 0 Then
            UpdateTemplate2007PR3A(oDatabase, oOTUtility, sVersion)
            ' Records that this run went through the PR2C -> PR3A step, for the PR3D step that
            ' follows.
            bAccountPRChange = True
        End If

        If StrComp(sVersion, "2007 PR3A") = 0 Then
            UpdateTemplate2007PR3D(oDatabase, oOTUtility, sTemplateName, sVersion, bAccountPRChange)
        End If

        If StrComp(sVersion, "2007 PR3D") = 0 Then
            UpdateTemplate2007PR3E(oDatabase, oOTUtility, sTemplateName, sVersion)
        End If

        If StrComp(sVersion, "2007 PR3E") = 0 Then
            UpdateTemplate2007PR3I(oDatabase, oOTUtility, sTemplateName, sVersion)
        End If

        If StrComp(sVersion, "2007 PR3I") = 0 Then
            UpdateTemplate2007PR3K(oDatabase, oOTUtility, sTemplateName, sVersion)
        End If

        If StrComp(sVersion, "2007 PR3K") = 0 Then
            UpdateTemplate2010PR3G(oDatabase, oOTUtility, sTemplateName, sVersion)
        End If

        If StrComp(sVersion, "2010 PR3G") = 0 Then
            UpdateTemplate2010PR3H(oDatabase, oOTUtility, sTemplateName, sVersion)
        End If

        If StrComp(sVersion, "2010 PR3H") = 0 Then
            UpdateTemplate2010PR3I(oDatabase, oOTUtility, sTemplateName, sVersion)
        End If

        If StrComp(sVersion, "2010 PR3I") = 0 Then
            UpdateTemplate2010PR3K(oDatabase, oOTUtility, sTemplateName, sVersion)
        End If

        If StrComp(sVersion, "2010 PR3K") = 0 Then
            UpdateTemplate2010PR3L(oDatabase, oOTUtility, sTemplateName, sVersion)
        End If

    End Sub

    ''' <summary>
    ''' Only called when no Version table exists. Such a database is treated as the oldest format,
    ''' "2006", so every update step runs on it.
    ''' </summary>
    Private Sub AddVersionTable(ByVal oDB As dao.Database)
        Dim sSQL As String

        ' First build version table
        sSQL = "CREATE TABLE [Version] " & _
            "([Number] TEXT(32) " & _
            "NOT NULL)"
        ' Number is limited to 32 characters, so any version string written later must fit in that
        ' width.
        oDB.Execute(sSQL)

        'Initialize version
        sSQL = "INSERT INTO [Version] ([Number]) " & _
            "VALUES('2006')"
        ' Exactly one row is inserted. The later UPDATE statements have no WHERE clause and rely
        ' on this single row.
        oDB.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' True when the database holds a table of that name.
    ''' </summary>
    Private Function TableExists(ByVal oDatabase As dao.Database, ByVal sTable As String) As Boolean
        Dim oRecordSet As dao.Recordset

        Try
            oRecordSet = oDatabase.OpenRecordset("Select * From [" & sTable & "] Where 1 = 0", dao.RecordsetTypeEnum.dbOpenForwardOnly, dao.RecordsetOptionEnum.dbReadOnly)
            oRecordSet.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' How many of the step's conditions the step writers store: those of type Undefined are left out.
    ''' </summary>
    Private Function WrittenConditionCount(ByVal oTradeStep As ITradeStep) As Integer
        Return oTradeStep.Conditions.FindAll(Function(oCondition) oCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined).Count
    End Function

    Private Function GetVersionNumber(ByVal oDatabase As dao.Database) As String
        '       Given a database that initially does not have a Version table
        '       Assumes 6.1 if no version table found
        Dim oRecordSet As dao.Recordset
        Dim sVersion As String
        Dim sSQL As String

        sVersion = ""
        sSQL = "Select [Number] From [Version]"
        ' A forward-only, read-only recordset is enough because only the first row is read.
        oRecordSet = oDatabase.OpenRecordset(sSQL, _
                    dao.RecordsetTypeEnum.dbOpenForwardOnly, _
                    dao.RecordsetOptionEnum.dbReadOnly)
        If (Not oRecordSet.EOF) Then
            'Read value from dB
            If Not IsDBNull(oRecordSet.Fields("Number").Value) Then
                sVersion = oRecordSet.Fields("Number").Value
            End If
        End If
        oRecordSet.Close()

        GetVersionNumber = sVersion
    End Function

    ''' <summary>
    ''' Rewrites the plan blob after reading it with the 5A layout. It also sets TimeLimit on
    ''' orders, which the 5A layout has no field for; OrderDetailsFromBinary5D reads it as an Int32
    ''' after OrderTIF.
    ''' </summary>
    Private Sub UpdateTemplate5A(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByRef sVersion As String)
        'Need to convert 
        'TimeLimit order param from single to int
        'Unit order param from string to enumerator
        'Convert order route back to default if the legacy route name changed in version PR5A
        Dim oRecordSet As dao.Recordset
        Dim oBin As BinaryReader
        Dim sSQL As String
        Dim oPlan As ITradePlan
        Dim oOrder As ITradePlanOrder
        Dim oCondition As ITradeCondition
        Dim oStep As ITradeStep

        ' Set before any work so that the version UPDATE below and the caller's next check both
        ' see "2006 PR5A".
        sVersion = "2006 PR5A"
        sSQL = "Select [TradePlanData] From [TemplateData]"
        oRecordSet = oDatabase.OpenRecordset(sSQL, _
                    dao.RecordsetTypeEnum.dbOpenDynaset, _
                    Type.Missing, Type.Missing)
        ' Only the first TemplateData row is converted; there is no MoveNext. An empty table skips
        ' the rewrite, but the version is still advanced below.
        If (Not oRecordSet.EOF) Then
            'Read value from database
            oBin = ReadBinaryData(oRecordSet.Fields("TradePlanData"))

            ' If there is no blob, the record is left untouched, yet the version is still moved
            ' forward.
            If (Not oBin Is Nothing) Then

                oPlan = New CTradePlan

                ' The blank strings, -1, 255 and 0 only fill the plan's context properties.
                ' TradePlanToBinary5A writes none of them back, so these values never reach the
                ' blob.
                TradePlanFromBinary5A(String.Empty, String.Empty, String.Empty, String.Empty, _
                                                    -1, 255, 0, oOTUtility, oBin, oPlan)

                oBin.Close()

                ' Every order under a StopOrder or LimitOrder condition gets TimeLimit 5. These
                ' are the only condition types whose reader creates an order.
                For Each oStep In oPlan.Steps
                    For Each oCondition In oStep.Conditions
                        If oCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Or _
                            oCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Then
                            For Each oOrder In oCondition.Orders
                                oOrder.TimeLimit = 5
                            Next
                        End If
                    Next
                Next

                ' Edit must come before the field is written and Update after it. Without the pair
                ' the new blob is not stored in the record.
                oRecordSet.Edit()

                TradePlanToBinary5A(oPlan, oRecordSet.Fields("TradePlanData"))

                oRecordSet.Update()
            End If
        End If
        oRecordSet.Close()

        ' SQLFixup is applied before the version text is embedded in the SQL literal.
        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

    End Sub

    '	==========================================================
    '	Name:	TradePlanFromBinary5A
    '	Written:	4/04/02
    '	Parameters:	sAccountName - Optional. Symbol of the
    '                       constituent trade plan. Used to fix up account
    '                       name. Constituent data will override plan data
    '               sSymbol - Optional. Symbol of the constituent trade
    '                       plan. Used to fix up symbol. Constituent data
    '                       will override plan data
    '	            sCountry - Optional. Country of the constituent trade
    '                       plan. Used to fix up counrty. Constituent data
    '                       will override plan data
    '               sExchange - Optional. Exchange of the constituent trade
    '                       plan. Used to fix up exchange. Constituent data
    '                       will override plan data
    '               nSymbolType - Optional. Symbol type of the
    '                       constituent trade plan. Used to fix up symbol
    '                       type. Constituent data will override plan data
    '               nPeriodicity - Optional. Periodicity of the constituent
    '                       trade plan. Used to fix up periodicity.
    '                       Constituent data will override plan data
    '               nCompression - Optional. Compression of the
    '                       constituent trade plan.
    '                       Used to fix up Compression. Constituent data will
    '                       override plan data
    '               oReader - Binary reader containing the trade plan
    '                       binary data
    '               oTradePlan - Trade plan to receive data
    '	Notes:		Used for single ITradePlan inside of an ITradePlan
    '   	        In addition to reading the trade plan, any child
    '               Conditions, Orders, or Stops are read as well.
    '	==========================================================
    Private Sub TradePlanFromBinary5A(ByVal sAccountName As String, _
                                ByVal sSymbol As String, ByVal sCountry As String, _
                                ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, _
                                ByVal nPeriodicity As VTBase70.enuPeriodicity, _
                                ByVal nCompression As Short, _
                                ByVal oOTUtility As IOTUtility, _
                                ByVal oReader As BinaryReader, _
                                ByRef oTradePlan As ITradePlan)
        Dim lNumSteps As Integer
        Dim lIndex As Integer
        Dim oStep As ITradeStep

        ' The context values passed in overwrite whatever the plan held. They are not part of the
        ' blob.
        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        ' The read order here must match the write order in TradePlanToBinary5A field for field.
        ' Any shift misreads everything that follows.
        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle

        ' With a count of zero or less, the loop does not run and the plan has no steps.
        lNumSteps = oReader.ReadInt32

        For lIndex = 0 To lNumSteps - 1
            oStep = New CTradeStep
            TradeStepFromBinary5A(oReader, oOTUtility, oStep)
            oTradePlan.AddTradeStep(oStep)
        Next

    End Sub

    '	==========================================================
    '	Name:	TradePlanToBinary5A
    '	Written:	4/04/02
    '	Parameters:	oPlan - Trade plan to save
    '	Notes: 
    '	    Used to convert a trade plan to a binary stream
    '	==========================================================
    Private Sub TradePlanToBinary5A(ByRef oTradePlan As ITradePlan, ByVal oField As dao.Field)
        Dim ioStream As System.IO.MemoryStream
        Dim oBin As BinaryWriter
        Dim oStep As ITradeStep

        ioStream = New System.IO.MemoryStream

        oBin = New BinaryWriter(ioStream)

        oBin.Write(oTradePlan.Started)
        oBin.Write(oTradePlan.CurrentStep)
        oBin.Write(oTradePlan.PreviousStep)
        oBin.Write(oTradePlan.InitialQuantity)
        ' The step count is written before the steps. The reader uses it to know how many steps
        ' follow.
        oBin.Write(oTradePlan.NumSteps)

        For Each oStep In oTradePlan.Steps
            TradeStepToBinary5A(oStep, oBin)
        Next

        ' The stream is appended to the field before the writer is closed, because closing the
        ' BinaryWriter also closes the MemoryStream it wraps.
        AppendBinaryData(ioStream, oField)

        oBin.Close()

    End Sub

    '	==========================================================
    '	Name:	TradeStepFromBinary5A
    '	Written:	4/04/02
    '	Parameters:	oBin - Binary reader containing the trade step
    '                       binary data
    '               oTradeStep - Trade plan to receive data
    '	Notes:		Used for single ITradeStep inside of an ITradePlan
    '   	        In addition to reading the trade step, any child
    '               Conditions, Orders, or Stops are read as well.
    '	==========================================================
    Private Sub TradeStepFromBinary5A(ByVal oReader As BinaryReader, _
                                ByVal oOTUtility As IOTUtility, _
                                ByRef oTradeStep As ITradeStep)
        Dim lNumConditions As Integer
        Dim lIndex As Integer
        Dim oCondition As ITradeCondition
        Dim tTest As DateTime

        'Reads step level Capital Allocated and BasedOnEquity
        'Unused and thus ignored. Eliminated in version 5.0a
        oReader.ReadSingle()
        oReader.ReadBoolean()

        ' The Single and Boolean read just above are discarded. They must still be read, because
        ' the writer emits placeholders in those positions.
        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean

        ' Dates are stored as OLE Automation doubles. A value outside the OLE date range makes
        ' FromOADate throw, which aborts the upgrade.
        tTest = DateTime.FromOADate(oReader.ReadDouble)
        oTradeStep.StartDate = tTest

        tTest = DateTime.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = tTest

        ' Conditions are read in stored order and added in that order. Their position in the step
        ' must survive the rewrite.
        lNumConditions = oReader.ReadInt32

        For lIndex = 0 To lNumConditions - 1
            oCondition = New CTradeCondition
            TradeConditionFromBinary5A(oReader, oOTUtility, oCondition)
            oTradeStep.AddCondition(oCondition)
        Next

    End Sub

    '	==========================================================
    '	Name:	TradeStepToBinary5A
    '	Written:	4/04/02
    '	Parameters: oTradeStep - Trade Step to be saved to database
    '               oWriter - Binary writer to save trade step to
    '	Notes: 
    '	    Used to convert a step to a binary stream
    '               All Orders Must Be Saved In Same Order They Were
    '                   Loaded Into Indicators and sub objects
    '	==========================================================
    Private Sub TradeStepToBinary5A(ByVal oTradeStep As ITradeStep, _
                                ByVal oWriter As BinaryWriter)
        Dim oCondition As ITradeCondition

        'Data every step has that unique app data for each step
        'First step level Capital Allocated and BasedOnEquity
        'Unused and thus deprecated. Eliminated in version 5.0a
        oWriter.Write(CSng(0))
        ' Placeholders for the discarded step fields. The readers still skip a Single and a
        ' Boolean here.
        oWriter.Write(False)

        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)

        oWriter.Write(WrittenConditionCount(oTradeStep))

        For Each oCondition In oTradeStep.Conditions
            ' Conditions whose type is None are not written. The reader sets None when a
            ' StopOrder's stop cannot be loaded.
            If oCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined Then
                TradeConditionToBinary5A(oCondition, oWriter)
            End If
        Next oCondition

    End Sub

    '	==========================================================
    '	Name:	TradeConditionFromBinary5A
    '	Written:	4/04/02
    '	Parameters:	oBin - Binary reader containing the trade condition
    '                       binary data
    '               oTradeCondition - Trade plan to receive data
    '	Notes:		Used for single ITradeCondition inside of an
    '                   ITradeStep
    '   	        In addition to reading the trade condition, any child
    '               Orders or Stops are read as well.
    '	==========================================================
    Private Sub TradeConditionFromBinary5A(ByVal oReader As BinaryReader, _
                                ByVal oOTUtility As IOTUtility, _
                                ByRef oTradeCondition As ITradeCondition)
        Dim lStopNameLen As Int32
        Dim sStopName As String
        Dim lStopParamCount As Int32
        Dim sStopParamName As String
        Dim lStopParamNameLen As Int32
        Dim sngStopParamValue As Single
        Dim lStopParamIndex As Int32
        Dim oSDKCollection As SortedList

        ' The stop lookup is fetched once per condition, before any bytes are read.
        oSDKCollection = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)

        ' Each condition starts with two Int16 values: the type, then the virtual type.
        oTradeCondition.ConditionType = oReader.ReadInt16
        oTradeCondition.VirtualType = oReader.ReadInt16

        'If this condition has orders, read the order
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Or _
            oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Then
            ' The order is read before the stop block, so a StopOrder that later becomes None has
            ' still consumed its order bytes.
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            OrderDetailsFromBinary5A(oReader, oTradeCondition.Orders(0))
        End If

        'If this condition has a stop, read the stop information.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or _
            oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth And _
            oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then

            ' And binds tighter than Or. This block runs for a stop condition, or for
            ' StopOrder only when VirtualType is DisplayEntry. The name length is one byte, so a
            ' stop name is at most 255 characters.
            lStopNameLen = oReader.ReadByte
            sStopName = New String(oReader.ReadChars(lStopNameLen))

            ' The parameter count is read before the stop is looked up. Every branch below needs
            ' it to consume exactly that many name/value pairs.
            lStopParamCount = oReader.ReadInt32

            'Create the stop so I can read the information into it???
            If oSDKCollection.ContainsKey(sStopName) Then
                ' A stop is created only for a name present in the stop collection. Otherwise Stop
                ' is left as it was.
                oTradeCondition.Stop = oOTUtility.CreateStop(CStr(oSDKCollection(sStopName)))
            End If

            If (oTradeCondition.Stop Is Nothing) = False Then
                If oTradeCondition.Stop.Compiled Then
                    'Read parameter data
                    For lStopParamIndex = 0 To lStopParamCount - 1
                        lStopParamNameLen = oReader.ReadByte
                        sStopParamName = New String(oReader.ReadChars(lStopParamNameLen))
                        sngStopParamValue = oReader.ReadSingle
                        ' A value is applied only when the stored name matches the stop's
                        ' parameter at the same index, ignoring case. Otherwise it is read and
                        ' dropped, which keeps the stream aligned.
                        If StrComp(sStopParamName, oTradeCondition.Stop.ParameterName(lStopParamIndex), 1) = 0 Then
                            oTradeCondition.Stop.ParameterValue(lStopParamIndex) = sngStopParamValue
                        End If
                    Next
                    ' UseClosePrice and Unit follow the parameter list in every branch. They are
                    ' read here and skipped in the branches below.
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean
                    oTradeCondition.Stop.Unit = oReader.ReadInt16

                Else
                    ' The stop is unusable, so the condition is downgraded: a stop-and-order
                    ' condition keeps its order, and a stop-only one becomes None. A None condition is then
                    ' dropped on write.
                    oTradeCondition.Stop = Nothing
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                    Else
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                    End If

                    ' The stop data is still consumed and discarded so that the fields after the
                    ' stop block are read from the right position.
                    For lStopParamIndex = 0 To lStopParamCount - 1
                        lStopParamNameLen = oReader.ReadByte
                        sStopParamName = New String(oReader.ReadChars(lStopParamNameLen))
                        sngStopParamValue = oReader.ReadSingle
                    Next
                    oReader.ReadBoolean()
                    oReader.ReadInt16()
                End If
            Else
                oTradeCondition.Stop = Nothing
                If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                Else
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                End If

                For lStopParamIndex = 0 To lStopParamCount - 1
                    lStopParamNameLen = oReader.ReadByte
                    sStopParamName = New String(oReader.ReadChars(lStopParamNameLen))
                    sngStopParamValue = oReader.ReadSingle
                Next
                oReader.ReadBoolean()
                oReader.ReadInt16()
            End If

        End If

        ' These trailing fields are read for every condition type, whether or not an order or stop
        ' block was present.
        oTradeCondition.CurrentLevel = oReader.ReadDouble
        oTradeCondition.DateSatisfied = DateTime.FromOADate(oReader.ReadDouble)
        oTradeCondition.DateModified = DateTime.FromOADate(oReader.ReadDouble)
        oTradeCondition.ConditionMet = oReader.ReadBoolean
        oTradeCondition.Satisfied = oReader.ReadBoolean
        oTradeCondition.NextStep = oReader.ReadInt32

    End Sub

    ''' <summary>
    ''' Writes a stop condition's stop: its name, its parameters' names and values, then (where the
    ''' layout holds it, bEntryCalcOption) its entry calculation, its close-price choice and its unit.
    ''' </summary>
    Friend Sub StopInfoToBinary(ByVal oWriter As BinaryWriter, ByVal tStopInfo As ITradeCondition.TypeStopInfo, ByVal bEntryCalcOption As Boolean)
        oWriter.Write(CByte(Len(tStopInfo.sName)))
        oWriter.Write(If(tStopInfo.sName, String.Empty).ToCharArray)
        oWriter.Write(tStopInfo.nNumParams)
        For i As Integer = 0 To tStopInfo.nNumParams - 1
            oWriter.Write(CByte(Len(tStopInfo.asParamNames(i))))
            oWriter.Write(If(tStopInfo.asParamNames(i), String.Empty).ToCharArray)
            oWriter.Write(tStopInfo.afParamValues(i))
        Next
        If bEntryCalcOption Then oWriter.Write(CInt(tStopInfo.nEntryCalcOption))
        oWriter.Write(tStopInfo.bUseClosePrice)
        oWriter.Write(CShort(tStopInfo.nUnit))
    End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary5D reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub TradeConditionToBinary5A(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' This layout holds one order.
            OrderDetailsToBinary5A(oWriter, If(oTradeCondition.Orders.Count > 0, oTradeCondition.Orders(0), New CTradePlanOrder))
        End If

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop) Then
            StopInfoToBinary(oWriter, tStopInfo, False)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
    End Sub

    ''' <summary>
    ''' Writes an order in the layout OrderDetailsFromBinary5D reads, the reader of the next upgrade step;
    ''' the readers up to 2007 PR3E read orders the same way, so the writers up to 2007 PR3A use it.
    ''' </summary>
    Private Sub OrderDetailsToBinary5A(ByVal oWriter As BinaryWriter, ByVal oTradePlanOrder As ITradePlanOrder)
        oWriter.Write(CBool(oTradePlanOrder.OrderSubmitted))
        oWriter.Write(CBool(oTradePlanOrder.OrderFilled))
        oWriter.Write(CBool(oTradePlanOrder.OrderError))
        oWriter.Write(If(oTradePlanOrder.OrderRoute, String.Empty))
        oWriter.Write(If(oTradePlanOrder.OrderToken, String.Empty))
        oWriter.Write(If(oTradePlanOrder.OrderNumber, String.Empty))
        oWriter.Write(CShort(oTradePlanOrder.OrderEvent))
        oWriter.Write(CShort(oTradePlanOrder.OrderAction))
        oWriter.Write(CShort(oTradePlanOrder.OrderType))
        oWriter.Write(CShort(oTradePlanOrder.OrderTIF))
        oWriter.Write(CInt(oTradePlanOrder.TimeLimit))
        oWriter.Write(CSng(oTradePlanOrder.Quantity))
        oWriter.Write(CSng(oTradePlanOrder.QuantityPercent))
        oWriter.Write(0)
        oWriter.Write(CDbl(oTradePlanOrder.LimitOffset))
        oWriter.Write(0.0)
        oWriter.Write(CDbl(oTradePlanOrder.StopOffset))
        oWriter.Write(0.0)
        oWriter.Write(0.0)
        oWriter.Write(0.0)
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetDirection))
        oWriter.Write(CShort(oTradePlanOrder.StopOffsetUnit))
        oWriter.Write(oTradePlanOrder.DateSubmitted.ToOADate)
        oWriter.Write(oTradePlanOrder.DateExecuted.ToOADate)
        oWriter.Write(CDbl(oTradePlanOrder.SubmittedPrice))
        oWriter.Write(CDbl(oTradePlanOrder.ExecutedPrice))
    End Sub

    Public Sub OrderDetailsFromBinary5A(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)

        ' The field order must match the byte layout exactly. Strings use StringFromBinary, and
        ' the Int16 fields are enumeration values.
        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean
        oTradePlanOrder.OrderError = oBin.ReadBoolean
        oTradePlanOrder.OrderRoute = StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = StringFromBinary(oBin)
        oTradePlanOrder.OrderEvent = oBin.ReadInt16
        oTradePlanOrder.OrderAction = oBin.ReadInt16
        oTradePlanOrder.OrderType = oBin.ReadInt16
        oTradePlanOrder.OrderTIF = oBin.ReadInt16
        oTradePlanOrder.Quantity = oBin.ReadSingle
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle
        ' This Int32 and the Doubles read without assignment below are stored fields that are no
        ' longer kept. They must still be consumed to keep the offsets right.
        oBin.ReadInt32()
        oTradePlanOrder.LimitOffset = oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffset = oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffsetDirection = oBin.ReadInt16
        oTradePlanOrder.StopOffsetUnit = oBin.ReadInt16
        oTradePlanOrder.DateSubmitted = DateTime.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.DateExecuted = DateTime.FromOADate(oBin.ReadDouble)
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble
        ' A route named "Dalriza", matched without regard to case, is replaced with "Default".
        ' This runs after the whole order has been read, so the layout is unaffected.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", 1) = 0 Then
            oTradePlanOrder.OrderRoute = "Default"
        End If

    End Sub

    ''' <summary>
    ''' Converts a PR5A blob to the PR5D layout, which adds TradePlanBase at the front of the plan
    ''' data.
    ''' </summary>
    Private Sub UpdateTemplate5D(ByVal oDatabase As dao.Database, ByVal oOTUtility As IOTUtility, ByRef sVersion As String)
        'Given a template that was last compiled with PR5A
        'Need to convert successfully compile the database in PR5D
        'Mirrors similar changes to trade package files from PR5A
        ' Changes were:
        '   TradePlanBase Name being added to trade plan.
        '   Change in Yes/No Distribution History struction
        ' The database name is needed as the trade plan base of templates.
        Dim oRecordSet As dao.Recordset
        Dim oBin As BinaryReader
        Dim sSQL As String
        Dim oPlan As ITradePlan
        Dim oFileInfo As FileInfo

        ' Set first, as in UpdateTemplate5A, so the version UPDATE and the caller's next check see
        ' "2006 PR5D".
        sVersion = "2006 PR5D"
        sSQL = "Select [TradePlanData] From [TemplateData]"
        oRecordSet = oDatabase.OpenRecordset(sSQL, _
                    dao.RecordsetTypeEnum.dbOpenDynaset, _
                    Type.Missing, Type.Missing)
        If (Not oRecordSet.EOF) Then
            'Read value from database
            oBin = ReadBinaryData(oRecordSet.Fields("TradePlanData"))

            If (Not oBin Is Nothing) Then

                oPlan = New CTradePlan

                ' Reads the layout written by the PR5A step, which has no TradePlanBase. The field
                ' is then set below and written by TradePlanToBinary5D.
                TradePlanFromBinary5D(String.Empty, String.Empty, String.Empty, _
                                        String.Empty, -1, 255, _
                                        0, oOTUtility, oBin, oPlan)
                oBin.Close()

                ' oDatabase.Name is the database file path. FileInfo.Name keeps only the file
                ' name.
                oFileInfo = New IO.FileInfo(oDatabase.Name)

                ' Every ".ott" in the file name is removed, not only a trailing one, e.g.
                ' "Momentum.ott" -> "Momentum".
                oPlan.TradePlanBase = Replace(oFileInfo.Name, ".ott", "")

                oRecordSet.Edit()

                TradePlanToBinary5D(oPlan, oRecordSet.Fields("TradePlanData"))

                oRecordSet.Update()

            End If
        End If
        oRecordSet.Close()

        sSQL = "Update [Version] Set [Number] = '" & SQLFixup(sVersion) & "'"
        oDatabase.Execute(sSQL)

    End Sub

    '	==========================================================
    '	Name:	TradePlanFromBinary5D
    '	Written:	4/04/02
    '	Parameters:	sAccountName - Optional. Symbol of the
    '                       constituent trade plan. Used to fix up account
    '                       name. Constituent data will override plan data
    '               sSymbol - Optional. Symbol of the constituent trade
    '                       plan. Used to fix up symbol. Constituent data
    '                       will override plan data
    '	            sCountry - Optional. Country of the constituent trade
    '                       plan. Used to fix up country. Constituent data
    '                       will override plan data
    '               sExchange - Optional. Exchange of the constituent trade
    '                       plan. Used to fix up exchange. Constituent data
    '                       will override plan data
    '               nSymbolType - Optional. Symbol type of the
    '                       constituent trade plan. Used to fix up symbol
    '                       type. Constituent data will override plan data
    '               nPeriodicity - Optional. Periodicity of the constituent
    '                       trade plan. Used to fix up periodicity.
    '                       Constituent data will override plan data
    '               nCompression - Optional. Compression of the
    '                       constituent trade plan.
    '                       Used to fix up Compression. Constituent data will
    '                       override plan data
    '               oReader - Binary reader containing the trade plan
    '                       binary data
    '               oTradePlan - Trade plan to receive data
    '	Notes:		Used for single ITradePlan inside of an ITradePlan
    '   	        In addition to reading the trade plan, any child
    '               Conditions, Orders, or Stops are read as well.
    '	==========================================================
    Private Sub TradePlanFromBinary5D(ByVal sAccountName As String, _
                                ByVal sSymbol As String, ByVal sCountry As String, _
                                ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, _
                                ByVal nPeriodicity As VTBase70.enuPeriodicity, _
                                ByVal nCompression As Short, _
                                ByVal oOTUtility As IOTUtility, _
                                ByVal oReader As BinaryReader, _
                                ByRef oTradePlan As ITradePlan)
        Dim lNumSteps As Integer
        Dim lIndex As Integer
        Dim oStep As ITradeStep

        oTradePlan.AccountName = sAccountName
        oTradePlan.Symbol = sSymbol
        oTradePlan.Country = sCountry
        oTradePlan.Exchange = sExchange
        oTradePlan.SymbolType = nSymbolType
        oTradePlan.Periodicity = nPeriodicity
        oTradePlan.Compression = nCompression

        oTradePlan.Started = oReader.ReadBoolean
        oTradePlan.CurrentStep = oReader.ReadInt32
        oTradePlan.PreviousStep = oReader.ReadInt32
        oTradePlan.InitialQuantity = oReader.ReadSingle

        lNumSteps = oReader.ReadInt32

        For lIndex = 0 To lNumSteps - 1
            oStep = New CTradeStep
            TradeStepFromBinary5D(oReader, oOTUtility, oStep)
            oTradePlan.AddTradeStep(oStep)
        Next

    End Sub

    '	==========================================================
    '	Name:	TradePlanToBinary5D
    '	Written:	4/04/02
    '	Parameters:	oPlan - Trade plan to save
    '	Notes: 
    '	    Used to convert a trade plan to a binary stream
    '               Writes two additional data fields the conversion to 5.0A
    '               ITradePlan.TradePlanBase used to default new numeric
    '                   templates.
    '               ITradePlan.AccountName used to specificy parent account
    '                   of every trade plan given it's account routing
    '	==========================================================
    Private Sub TradePlanToBinary5D(ByRef oTradePlan As ITradePlan, ByVal oField As dao.Field)
        Dim ioStream As System.IO.MemoryStream
        Dim oBin As BinaryWriter
        Dim oStep As ITradeStep

        ioStream = New System.IO.MemoryStream

        oBin = New BinaryWriter(ioStream)

        ' TradePlanBase is written first, using BinaryWriter's length-prefixed string format.
        ' Readers of the PR5D layout must read it before Started.
        oBin.Write(oTradePlan.TradePlanBase)
        oBin.Write(oTradePlan.Started)
        oBin.Write(oTradePlan.CurrentStep)
        oBin.Write(oTradePlan.PreviousStep)
        oBin.Write(oTradePlan.InitialQuantity)
        oBin.Write(oTradePlan.NumSteps)

        For Each oStep In oTradePlan.Steps
            TradeStepToBinary5D(oStep, oBin)
        Next

        AppendBinaryData(ioStream, oField)

        oBin.Close()
    End Sub

    '	==========================================================
    '	Name:	TradeStepFromBinary5D
    '	Written:	4/04/02
    '	Parameters:	oBin - Binary reader containing the trade step
    '                       binary data
    '               oTradeStep - Trade plan to receive data
    '	Notes:		Used for single ITradeStep inside of an ITradePlan
    '   	        In addition to reading the trade step, any child
    '               Conditions, Orders, or Stops are read as well.
    '	==========================================================
    Private Sub TradeStepFromBinary5D(ByVal oReader As BinaryReader, _
                                ByVal oOTUtility As IOTUtility, _
                                ByRef oTradeStep As ITradeStep)
        Dim lNumConditions As Integer
        Dim lIndex As Integer
        Dim oCondition As ITradeCondition
        Dim tTest As DateTime

        'Reads step level Capital Allocated and BasedOnEquity
        'Unused and thus ignored. Eliminated in version 5.0a
        oReader.ReadSingle()
        oReader.ReadBoolean()

        oTradeStep.Started = oReader.ReadBoolean
        oTradeStep.Completed = oReader.ReadBoolean

        tTest = DateTime.FromOADate(oReader.ReadDouble)
        oTradeStep.StartDate = tTest

        tTest = DateTime.FromOADate(oReader.ReadDouble)
        oTradeStep.CompletedDate = tTest

        ' As in the 5A reader, a count of zero or less leaves the step with no conditions.
        lNumConditions = oReader.ReadInt32

        For lIndex = 0 To lNumConditions - 1
            oCondition = New CTradeCondition
            TradeConditionFromBinary5D(oReader, oOTUtility, oCondition)
            oTradeStep.AddCondition(oCondition)
        Next

    End Sub

    '	==========================================================
    '	Name:	TradeStepToBinary5D
    '	Written:	4/20/04
    '	Parameters: oTradeStep - Trade Step to be saved to database
    '               oWriter - Binary writer to save trade step to
    '	Notes:
    '	    Used to convert a step to a binary stream
    '               All Orders Must Be Saved In Same Order They Were
    '                   Loaded Into Indicators and sub objects
    '	==========================================================
    Private Sub TradeStepToBinary5D(ByVal oTradeStep As ITradeStep, _
                                ByVal oWriter As BinaryWriter)
        Dim oCondition As ITradeCondition

        'Data every step has that unique app data for each step
        'First step level Capital Allocated and BasedOnEquity
        'Unused and thus deprecated. Eliminated in version 5.0a
        oWriter.Write(0.0F)
        ' Placeholders matching the Single and Boolean that the readers skip.
        oWriter.Write(False)

        oWriter.Write(oTradeStep.Started)
        oWriter.Write(oTradeStep.Completed)
        oWriter.Write(oTradeStep.StartDate.ToOADate)
        oWriter.Write(oTradeStep.CompletedDate.ToOADate)

        oWriter.Write(WrittenConditionCount(oTradeStep))

        For Each oCondition In oTradeStep.Conditions
            If oCondition.ConditionType <> ITradeCondition.enuConditionType.enuUndefined Then
                TradeConditionToBinary5D(oCondition, oWriter)
            End If
        Next oCondition

    End Sub

    '	==========================================================
    '	Name:	TradeConditionFromBinary5D
    '	Written:	4/20/04
    '	Parameters:	oBin - Binary reader containing the trade condition
    '                       binary data
    '               oTradeCondition - Trade plan to receive data
    '	Notes:		Used for single ITradeCondition inside of an
    '                   ITradeStep
    '   	        In addition to reading the trade condition, any child
    '               Orders or Stops are read as well.
    '	==========================================================
    Private Sub TradeConditionFromBinary5D(ByVal oReader As BinaryReader, _
                                ByVal oOTUtility As IOTUtility, _
                                ByRef oTradeCondition As ITradeCondition)
        Dim lStopNameLen As Int32
        Dim sStopName As String
        Dim lStopParamCount As Int32
        Dim sStopParamName As String
        Dim lStopParamNameLen As Int32
        Dim sngStopParamValue As Single
        Dim lStopParamIndex As Int32
        Dim oSDKCollection As SortedList

        oSDKCollection = oOTUtility.GetSDKCollection(IOTUtility.enuSDKCollectionType.enuStops)

        oTradeCondition.ConditionType = oReader.ReadInt16()
        oTradeCondition.VirtualType = oReader.ReadInt16()

        'If this condition has orders, read the order
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Or _
            oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Then
            oTradeCondition.Orders.Add(New CTradePlanOrder)
            OrderDetailsFromBinary5D(oReader, oTradeCondition.Orders(0))
        End If

        'If this condition has a stop, read the stop information.
        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or _
            oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth And _
            oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then

            ' Same layout and rules as TradeConditionFromBinary5A: a byte length, then the name
            ' characters, then the parameter count.
            lStopNameLen = oReader.ReadByte()
            sStopName = New String(oReader.ReadChars(lStopNameLen))

            lStopParamCount = oReader.ReadInt32()

            'Create the stop so I can read the information into it???
            If oSDKCollection.ContainsKey(sStopName) Then
                oTradeCondition.Stop = oOTUtility.CreateStop(CStr(oSDKCollection.Item(sStopName)))
            End If

            If (oTradeCondition.Stop Is Nothing) = False Then
                If oTradeCondition.Stop.Compiled Then
                    'Read parameter data
                    For lStopParamIndex = 0 To lStopParamCount - 1
                        lStopParamNameLen = oReader.ReadByte()
                        sStopParamName = New String(oReader.ReadChars(lStopParamNameLen))
                        sngStopParamValue = oReader.ReadSingle()
                        If StrComp(sStopParamName, oTradeCondition.Stop.ParameterName(lStopParamIndex), 1) = 0 Then
                            oTradeCondition.Stop.ParameterValue(lStopParamIndex) = sngStopParamValue
                        End If
                    Next
                    oTradeCondition.Stop.UseClosePrice = oReader.ReadBoolean()
                    oTradeCondition.Stop.Unit = oReader.ReadInt16()

                Else
                    oTradeCondition.Stop = Nothing
                    If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                    Else
                        oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                    End If

                    For lStopParamIndex = 0 To lStopParamCount - 1
                        lStopParamNameLen = oReader.ReadByte()
                        sStopParamName = New String(oReader.ReadChars(lStopParamNameLen))
                        sngStopParamValue = oReader.ReadSingle()
                    Next
                    oReader.ReadBoolean()
                    oReader.ReadInt16()
                End If
            Else
                oTradeCondition.Stop = Nothing
                If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder
                Else
                    oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuUndefined
                End If

                For lStopParamIndex = 0 To lStopParamCount - 1
                    lStopParamNameLen = oReader.ReadByte()
                    sStopParamName = New String(oReader.ReadChars(lStopParamNameLen))
                    sngStopParamValue = oReader.ReadSingle()
                Next
                oReader.ReadBoolean()
                oReader.ReadInt16()
            End If

        End If

        oTradeCondition.CurrentLevel = oReader.ReadDouble()
        oTradeCondition.DateSatisfied = DateTime.FromOADate(oReader.ReadDouble())
        oTradeCondition.DateModified = DateTime.FromOADate(oReader.ReadDouble())
        oTradeCondition.ConditionMet = oReader.ReadBoolean()
        oTradeCondition.Satisfied = oReader.ReadBoolean()
        oTradeCondition.NextStep = oReader.ReadInt32()

    End Sub

    ''' <summary>
    ''' Writes a condition in the layout TradeConditionFromBinary5K reads, the reader of the next upgrade step.
    ''' </summary>
    Private Sub TradeConditionToBinary5D(ByVal oTradeCondition As ITradeCondition, ByVal oWriter As BinaryWriter)
        Dim tStopInfo As ITradeCondition.TypeStopInfo = oTradeCondition.StopInfo

        oWriter.Write(CShort(oTradeCondition.ConditionType))
        oWriter.Write(CShort(oTradeCondition.VirtualType))

        If oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth Then
            ' This layout holds one order.
            OrderDetailsToBinary5A(oWriter, If(oTradeCondition.Orders.Count > 0, oTradeCondition.Orders(0), New CTradePlanOrder))
        End If

        If (oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Or oTradeCondition.ConditionType = ITradeCondition.enuConditionType.enuBoth) And oTradeCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
            StopInfoToBinary(oWriter, tStopInfo, False)
        End If

        oWriter.Write(oTradeCondition.CurrentLevel)
        oWriter.Write(oTradeCondition.DateSatisfied.ToOADate)
        oWriter.Write(oTradeCondition.DateModified.ToOADate)
        oWriter.Write(oTradeCondition.ConditionMet)
        oWriter.Write(oTradeCondition.Satisfied)
        oWriter.Write(oTradeCondition.NextStep)
    End Sub

    Public Sub OrderDetailsFromBinary5D(ByVal oBin As BinaryReader, ByRef oTradePlanOrder As ITradePlanOrder)

        oTradePlanOrder.OrderSubmitted = oBin.ReadBoolean()
        oTradePlanOrder.OrderFilled = oBin.ReadBoolean()
        oTradePlanOrder.OrderError = oBin.ReadBoolean()
        oTradePlanOrder.OrderRoute = StringFromBinary(oBin)
        oTradePlanOrder.OrderToken = StringFromBinary(oBin)
        oTradePlanOrder.OrderNumber = StringFromBinary(oBin)
        oTradePlanOrder.OrderEvent = oBin.ReadInt16()
        oTradePlanOrder.OrderAction = oBin.ReadInt16()
        oTradePlanOrder.OrderType = oBin.ReadInt16()
        oTradePlanOrder.OrderTIF = oBin.ReadInt16()
        ' TimeLimit is an Int32 after OrderTIF in this layout. The 5A reader has no such field,
        ' which is why UpdateTemplate5A sets it explicitly.
        oTradePlanOrder.TimeLimit = oBin.ReadInt32()
        oTradePlanOrder.Quantity = oBin.ReadSingle()
        oTradePlanOrder.QuantityPercent = oBin.ReadSingle()
        ' This Int32 is read and discarded, as in the 5A layout.
        oBin.ReadInt32()
        oTradePlanOrder.LimitOffset = oBin.ReadDouble()
        'Skipped
        oBin.ReadDouble()
        oTradePlanOrder.StopOffset = oBin.ReadDouble()
        'Skipped
        oBin.ReadDouble()
        oBin.ReadDouble()
        oBin.ReadDouble()
        oTradePlanOrder.StopOffsetDirection = oBin.ReadInt16()
        oTradePlanOrder.StopOffsetUnit = oBin.ReadInt16()
        oTradePlanOrder.DateSubmitted = DateTime.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.DateExecuted = DateTime.FromOADate(oBin.ReadDouble())
        oTradePlanOrder.SubmittedPrice = oBin.ReadDouble()
        oTradePlanOrder.ExecutedPrice = oBin.ReadDouble()
        ' The same route rename as in the 5A reader, applied after the whole record has been read.
        If StrComp(oTradePlanOrder.OrderRoute, "Dalriza", 1) = 0 Then
            oTradePlanOrder.OrderRoute = "Default"
        End If
    End Sub

#End Region

End Module
