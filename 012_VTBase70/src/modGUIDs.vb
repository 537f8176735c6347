Option Explicit On
Option Strict On
''' <summary>
''' Holds only compile-time string constants and has no runtime code. Each value is a GUID written
''' in the 36-character 8-4-4-4-12 hex form without braces, which is the form GuidAttribute takes.
''' Because these are Const, each use site gets the text copied in at build time, which is what lets
''' them be passed as attribute arguments. Friend scope limits references by name to this assembly.
''' Outside it, a type is matched only by the GUID value itself, never by these names.
''' </summary>
Friend Module modGUIDs
    ''' <summary>
    ''' Holds the same text as the enclosing Namespace declaration, but the compiler does not link
    ''' the two. Renaming the namespace leaves this string as it was, so keep them in step by hand
    ''' if both are meant to agree.
    ''' </summary>
    Friend Const BASE_NAMESPACE As String = "VTBase70"
    ''' <summary>
    ''' Must not equal any type ID below, even though it is declared apart from them.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "173FA9A4-1240-4A72-AC6A-9450C1C47C6E"

    ''' <summary>
    ''' A class ID and the ID of that class's interface are two separate COM identities and must
    ''' differ from each other. The CGlobals pair below follows the same rule.
    ''' </summary>
    Friend Const CBaseLibClassId As String = "47169B4A-89DC-4C3E-A4CC-54C42154B277"
    ''' <summary>
    ''' Visual Basic has no conversion from String to Guid, so code that needs a Guid value from
    ''' this pair must pass the text to New Guid or Guid.Parse. Those calls throw FormatException at
    ''' run time for malformed text, because to the compiler the constant is only a string.
    ''' </summary>
    Friend Const CBaseLibInterfaceId As String = "2976B428-F144-4FA1-A5F2-E39AD251CE2C"
    ''' <summary>
    ''' The CGlobals class ID and interface ID are both plain String constants. If the two lines
    ''' were swapped, each role would silently take the other's identity, because nothing in the
    ''' type system tells a class ID from an interface ID.
    ''' </summary>
    Friend Const CGlobalsClassId As String = "D0BAF388-5DF3-4F00-8D5C-1AA28DC30B56"
    Friend Const CGlobalsInterfaceId As String = "948AFDEA-C76A-4A4E-9A8A-2C1DA5A7A71D"
    ''' <summary>
    ''' Under COM rules an interface ID stands for one fixed set of members in a fixed order. If a
    ''' published interface gains, loses or reorders members, it needs a new ID rather than keeping
    ''' this one.
    ''' </summary>
    Friend Const INSAnalyzeNotifyGUID As String = "0B93A1F6-78DF-4FA6-AFE8-88907647C5D7"
    ''' <summary>
    ''' Module members are promoted to the enclosing namespace, so code in this assembly can write
    ''' INSDisplaySettingsGUID without the modGUIDs prefix. A local variable or member with the same
    ''' name that is in scope at a use site hides this constant there.
    ''' </summary>
    Friend Const INSDisplaySettingsGUID As String = "D335C8BD-314E-4F43-B0BC-594B34291379"
    ''' <summary>
    ''' Each value is 36 characters: 8+4+4+4+12 = 32 hex digits, each worth 4 bits, giving 128 bits,
    ''' plus 4 hyphens. Text written with braces or without hyphens is still accepted by Guid.Parse,
    ''' but it will not match these entries in a plain text comparison.
    ''' </summary>
    Friend Const INSDPGUID As String = "915EA1F0-C527-457E-97D7-C77EF25904CC"
    Friend Const INSIndicatorGUID As String = "5ACB7155-B295-453D-A667-95D2A062675D"
    ''' <summary>
    ''' INSIndicatorLibGUID and INSIndicatorGUID share a stem but hold unrelated values, so neither
    ''' can be worked out from the other.
    ''' </summary>
    Friend Const INSIndicatorLibGUID As String = "266A69FB-98C3-4228-8776-E76B07152901"
    Friend Const INSLoadSaveGUID As String = "9208D520-ABF9-481D-9CE2-F882A4AB0675"
    Friend Const INSMeasureGUID As String = "E69AAB84-D0BE-475E-8998-2EFCB2F0D955"
    Friend Const INSMouseGUID As String = "9FFC3D2D-A342-4013-83B1-181117B84A3A"
    ''' <summary>
    ''' INSMouseGUID, INSMouseCBGUID and INSMouseFormGUID are three separate entries. Give a new
    ''' variant its own freshly generated value rather than editing a few digits of a neighbour,
    ''' which risks landing on a value already used elsewhere in this module.
    ''' </summary>
    Friend Const INSMouseCBGUID As String = "60BC876F-2FE1-41B5-952F-D9297A59C07F"
    Friend Const INSMouseFormGUID As String = "FE8D21BF-C9CE-4370-8D8B-83C027121142"
    Friend Const INSPlottableGUID As String = "678DA0E0-D923-4E93-B0B0-E4C4E2503F1D"
    Friend Const INSPlottableSettingsGUID As String = "EAEE9F26-7293-44AB-883B-4379372A8314"
    Friend Const INSStopsGUID As String = "D2795319-4057-4414-813F-F929738CF6F6"
    ''' <summary>
    ''' INSStopInfoGUID and TypeStopInfo_GUID further down hold different values. The shared words
    ''' StopInfo do not link them, so a use site gets whichever name it spells.
    ''' </summary>
    Friend Const INSStopInfoGUID As String = "729FE8FF-C2D4-479B-A4C1-BED30EFAF93B"
    Friend Const INSStrategyBlockGUID As String = "AB5943CD-A1C7-45C3-A5D4-10C0DD37855E"
    Friend Const INSVoteLineGUID As String = "3616C049-CD58-4FF2-931C-A1344DF1FD20"
    Friend Const INSVotingSignalsGUID As String = "34B465FD-6883-4A94-8038-CBEF49F0C0CD"
    ''' <summary>
    ''' The compiler never compares the values of constants with one another, so two entries holding
    ''' the same text build without any warning. Uniqueness across the whole module depends only on
    ''' each new value being generated fresh.
    ''' </summary>
    Friend Const IOTDataNotifyGUID As String = "0E158267-B154-4BE2-9886-DB0175A51913"
    Friend Const IOTDataNotifyTicksGUID As String = "579A4AA3-D32B-4D0F-877C-170A0C95AD8A"
    ''' <summary>
    ''' IOTRTDataGUID, IOTRealTimeV2GUID and IOTRealTimeClientGUID further down are three unrelated
    ''' values, although their names overlap.
    ''' </summary>
    Friend Const IOTRTDataGUID As String = "998EA260-2D26-40FE-9A9F-1DC744F0C330"
    ''' <summary>
    ''' IOTSystemGUID is not related in value to IOTSystemPlotGUID or IOTSystemPlotExGUID below.
    ''' Changing any one of the three leaves the other two as they are.
    ''' </summary>
    Friend Const IOTSystemGUID As String = "6F4B1E38-C8D2-4605-B010-25D0C99BC502"
    Friend Const IOTTestingGUID As String = "6D8DA803-E7DF-435C-9428-8EEB0828932E"
    Friend Const IOTVBAScriptNotifyGUID As String = "BFC95D97-AA59-4255-BD4C-AE10ED26E288"
    ''' <summary>
    ''' INSCalculationsGUID sits among IOT-prefixed entries. The order of constants in this module
    ''' has no effect on any value or on how a name is resolved, so entries can be moved without
    ''' changing anything a caller sees.
    ''' </summary>
    Friend Const INSCalculationsGUID As String = "DE110BD9-3EBF-48AD-A3D1-17ABAB89F20F"
    Friend Const IOTCOTCommodityDataGUID As String = "0E5025B7-24FB-4E7F-B5E5-7D1E60AB85C9"
    ''' <summary>
    ''' IOTSeasonalityDataGUID and ISeasonalityModuleBase_GUID further down are two separate values,
    ''' despite the shared word in their names.
    ''' </summary>
    Friend Const IOTSeasonalityDataGUID As String = "43402D77-D472-43F2-A341-F45E77B29820"

    ''' <summary>
    ''' Guid.ToString returns lower-case hex digits. An ordinal string comparison between that
    ''' output and this upper-case text fails even when both name the same GUID.
    ''' </summary>
    Friend Const IOTDPGUID As String = "1969EDA6-F6F4-4001-86A5-0410762AC395"
    Friend Const INSTradePeriodPCGUID As String = "081B9D36-665D-4140-9BEC-4CE07E59D7BD"
    Friend Const IOTGraphGUID As String = "2C64D48D-764B-46B8-BF30-6FC92BAC3BE2"
    ''' <summary>
    ''' IOTGraphGUID, IOTGraphManagerGUID and IOTGraphNotify_GUID further down are three independent
    ''' values. The Manager and Notify suffixes do not derive them from the base entry.
    ''' </summary>
    Friend Const IOTGraphManagerGUID As String = "6D7E52AF-FC92-4FF3-8178-D262F82CA167"
    Friend Const IOTPictureGUID As String = "8695F34F-5776-4952-A4D7-7BBE25EAD583"
    Friend Const IOTSystemPlotGUID As String = "742B715D-E924-4595-9E76-5B5450C4695E"
    ''' <summary>
    ''' Kept separate from IOTSystemPlotGUID. The plain and Ex interfaces are distinct identities,
    ''' so editing either value does not carry over to the other.
    ''' </summary>
    Friend Const IOTSystemPlotExGUID As String = "8C1BEFB4-8926-4217-8619-0D9AA7B6DB48"
    Friend Const IOTSignalsGUID As String = "05AD7A4C-18E6-405D-9DBF-0727C5EEF099"
    ''' <summary>
    ''' Kept separate from IOTSignalsGUID for the same reason as the Ex entry above.
    ''' </summary>
    Friend Const IOTSignalsExGUID As String = "8A935EB1-4D9C-414A-AB55-EB9B64617F74"
    ''' <summary>
    ''' IOTDPMgrGUID and IOTDPGUID above share a stem only. Their values are unrelated, as is
    ''' INSDPGUID near the top.
    ''' </summary>
    Friend Const IOTDPMgrGUID As String = "30CB134B-4439-4639-BDC5-B4CCE73F8CF8"
    Friend Const INSSymbolGUID As String = "7C20F557-F63A-49D4-8C57-25259B101B23"
    Friend Const IOTDownloadGUID As String = "B164E72F-DF42-4B78-9F7A-CD2C388AB4F6"
    Friend Const IOTProcessGUID As String = "377B07B9-CD8F-4DFD-94CC-F37A05DE0AE5"
    ''' <summary>
    ''' IOTProcessStatusGUID stands on its own and is not derived from IOTProcessGUID or
    ''' IOTProcessV2GUID. Editing one of the three changes nothing about the others.
    ''' </summary>
    Friend Const IOTProcessStatusGUID As String = "393CF75B-31D2-455A-A11D-1C04055E7CD4"
    ''' <summary>
    ''' Kept separate from IOTProcessGUID. A client bound to the older ID keeps binding to that
    ''' interface and never to this one.
    ''' </summary>
    Friend Const IOTProcessV2GUID As String = "AFB7723F-9259-41A4-A670-4956DC624B9D"
    ''' <summary>
    ''' IOTRealTimeV2GUID has no unsuffixed IOTRealTime partner in this module. The V2 in its name
    ''' does not tie its value to any other entry.
    ''' </summary>
    Friend Const IOTRealTimeV2GUID As String = "206A4B2E-44BA-4536-BF7E-7B6FE2B326C1"
    Friend Const IOTRealTimeClientGUID As String = "742197EA-3C24-486F-9E86-4FA9E025FC8A"
    Friend Const INSTransformGUID As String = "E15326A0-4C85-4CB5-8766-4DE53B197084"
    Friend Const INSTimeZoneMgrGUID As String = "DC037531-B90C-487D-949A-850FCC972731"
    Friend Const INSTimeZoneGUID As String = "77465AC2-F6E4-4664-BB4F-1B0613622FD5"
    Friend Const INSChartGUID As String = "4E93F0AE-D065-4481-8790-8CD374F60425"
    Friend Const INSChartMenuEventsGUID As String = "093B167B-F7B6-4A80-84D0-83D8AF993126"
    ''' <summary>
    ''' This enu-named entry sits among the interface-style entries rather than in the enumeration
    ''' block further down. Where it is placed has no effect on its value or on how it is
    ''' referenced.
    ''' </summary>
    Friend Const enuChartRightClickGUID As String = "D4CEA57D-5CFD-46A1-8A5E-34310FACEC3D"
    ''' <summary>
    ''' From here most names end in _GUID rather than a bare GUID. That is spelling only: both
    ''' styles hold the same kind of 36-character text and are referenced the same way.
    ''' </summary>
    Friend Const IAccount_GUID As String = "0F077BFC-FB8D-4DD0-9D20-DE1FF5106C6E"
    Friend Const IAccountCollection_GUID As String = "95D6AD4D-6A3B-4B87-B8E8-B28F3974268B"
    Friend Const IAccountEventsNotify_GUID As String = "A192BBEA-93B4-403B-8374-FEDB03E0A23C"
    ''' <summary>
    ''' IAlert_GUID, IAlertManager_GUID and IAlertNotify_GUID are three distinct values. An item,
    ''' its manager and its notify entry never share or derive values from one another.
    ''' </summary>
    Friend Const IAlert_GUID As String = "DFCA2373-644F-4195-8434-25057D3E1170"
    Friend Const IAlertManager_GUID As String = "8C4E06E6-695F-4295-8AB6-6AE6C4AC34FA"
    Friend Const IAlertNotify_GUID As String = "4D0B57C9-70E2-4CC9-9CE2-F285EACE8766"
    Friend Const IAnalyze_GUID As String = "2D8C2D84-6015-4451-9888-9236C1962F23"
    Friend Const IAnalyzeManager_GUID As String = "CF876398-D609-422B-AD80-E8F95DD5644D"
    ''' <summary>
    ''' The IBroker entries here, like the IOrder and IPosition groups that follow, are each an
    ''' independent identity. A collection entry does not reuse the value of the item entry it is
    ''' named after.
    ''' </summary>
    Friend Const IBrokerClient_GUID As String = "991E8577-3074-464B-8EE4-F947738B7BD7"
    Friend Const IBrokerClientCollection_GUID As String = "A66FF0FF-91D8-4E31-87F7-0175695DC51F"
    Friend Const IBrokerEventsNotify_GUID As String = "D9E2AE22-CAB7-40E2-A703-AB93571DCAB4"
    Friend Const IBrokerManager_GUID As String = "D0F49B07-93B5-4805-8D20-12BD14F0C486"
    ''' <summary>
    ''' IDataManager_GUID and IDataServer_GUID further down are unrelated values. The shared word
    ''' Data carries no link between them.
    ''' </summary>
    Friend Const IDataManager_GUID As String = "AD261D6A-6768-4652-A5DD-D1E06A45B43C"
    Friend Const IGameControl_GUID As String = "A16615F4-7426-486B-8C8A-53935BD52814"
    Friend Const ILabControl_GUID As String = "45A4CEB4-0036-4DF8-8FF3-9CAFB0772AE6"
    ''' <summary>
    ''' IMoneyZoneModuleBase_GUID and the two enuMoneyZone entries in the enumeration block are
    ''' separate. None of the three is computed from another.
    ''' </summary>
    Friend Const IMoneyZoneModuleBase_GUID As String = "E09F52D0-CFCC-40C6-82AD-8AD69BA1D5CF"
    Friend Const INSCollection_GUID As String = "0ED58F66-2C24-4456-9B3E-94FAF07C600C"
    Friend Const INSGenericCallback_GUID As String = "2E48C0E6-74C8-4282-B129-FE50C0FB5366" ' Methods for a generic callback object
    Friend Const IOrder_GUID As String = "9BB00C68-01FE-4188-A759-68B9FFEBE914"
    Friend Const IOrderSupport_GUID As String = "79613D19-E3BD-4ACD-B3BA-17F7FE6DCDBB"
    Friend Const IOrderCollection_GUID As String = "994B6772-A994-4CCB-A71E-FDE5F51151BA"
    Friend Const IOrderEventsNotify_GUID As String = "9C14BAA8-6E77-49F7-8FBD-4D7D765FE187"
    Friend Const IOrderHistoryList_GUID As String = "D24B4498-5397-4331-BD4B-5B898C12797C"
    Friend Const IOrderNotification_GUID As String = "61855A3A-7CFF-429D-B946-B49E4AF3FE7C"
    Friend Const IOrderNotificationCollection_GUID As String = "97C330C9-BB11-4418-8710-DE26EA935E09"
    Friend Const IOrderNotificationEventsNotify_GUID As String = "215D94EA-9CEE-4DA1-9263-2C8F6D56EFF9"
    ''' <summary>
    ''' IOTAnalyzeNotify_GUID and INSAnalyzeNotifyGUID near the top have close names but different
    ''' values. The prefix and suffix together decide which identity a use site gets.
    ''' </summary>
    Friend Const IOTAnalyzeNotify_GUID As String = "006FC9C8-35C1-451C-BB1A-63044BD0635A"
    Friend Const IOTGraphNotify_GUID As String = "39EDAE80-1396-45A0-80CE-44CB00817D86"
    Friend Const IOTSignalWatch_GUID As String = "582C5E64-FE3F-4482-9C8F-9D52D1FD7B4D"
    Friend Const IOTUIDataServer_GUID As String = "6DC6DF09-080B-47F1-8C79-C9D881098BB6"
    Friend Const IOTUtility_GUID As String = "CDCDF5BC-7364-4473-B86D-A3AF9374AEDC"
    Friend Const IPosition_GUID As String = "5AACB469-88A2-4B7D-8C0C-8A757271ED09"
    Friend Const IPositionCollection_GUID As String = "040D999B-9A2C-43D7-BA7B-6B2AFB7AF0E8"
    Friend Const IPositionEventsNotify_GUID As String = "098A92C5-453F-4867-A510-973917780101"
    Friend Const IPositionHistoryList_GUID As String = "413F9F98-617D-4951-9BED-B0DCAF7FA77C"
    Friend Const IQuoteEventsNotify_GUID As String = "D4AFC527-137A-48F1-A006-E4FEFF3DB276"
    ''' <summary>
    ''' ITradePlanEventsNotify_GUID sits among the quote entries rather than with the ITradePlan
    ''' group below. Because order carries no meaning here, it still behaves exactly like the other
    ''' ITradePlan names.
    ''' </summary>
    Friend Const ITradePlanEventsNotify_GUID As String = "8E5B9C94-0D4E-4B48-A5A5-A275B422342B"
    Friend Const IQuoteManager_GUID As String = "176B3A61-BB5F-4530-9276-5E748134C1A2"
    Friend Const IRoute_GUID As String = "C9152F81-CF74-4185-ADC2-1BF6E85FFA6B"
    Friend Const IRouteCollection_GUID As String = "C87C949C-57F1-448D-9229-674DB0EEED38"
    Friend Const IFulcrum_GUID As String = "AB1D6FF4-38DD-49BD-B472-5A3E1F8A6E09"
    Friend Const IFulcrumManager_GUID As String = "0A0BB159-7744-4C88-A0B5-7D9343AF3E0A"
    Friend Const IFulcrumNotify_GUID As String = "B517D3DE-4955-4459-A633-BD2C65A84FBC"
    Friend Const IRTManagerEvents_GUID As String = "862AAE9B-6AB4-4889-B475-74968948A062"
    Friend Const ISeasonalityModuleBase_GUID As String = "C36046D3-A451-4650-A868-7A6782D782A9"
    Friend Const ITradeCondition_GUID As String = "C839BD38-4EA7-411E-A6EE-CB62935904EA"
    ''' <summary>
    ''' ITradePlan_GUID, ITradePlanTemplate_GUID, ITradePlanManager_GUID, ITradePlanOrder_GUID and
    ''' ITradePlanState_GUID are five distinct values. The TypeTradePlanState entries further down
    ''' are different again.
    ''' </summary>
    Friend Const ITradePlan_GUID As String = "CABF81D9-25BE-414A-A9AE-095815C2E0DE"
    Friend Const ITradePlanTemplate_GUID As String = "5561A9FD-1BBF-45BD-9C67-718CA5E1D5E7"
    Friend Const ITradePlanManager_GUID As String = "A3322CE8-FA92-4978-9A4E-B1776A18D792"
    Friend Const ITradePlanOrder_GUID As String = "281959DD-C528-4AE1-95AE-F97D7B9B51B0"
    Friend Const ITradePlanState_GUID As String = "9812EDD5-4B45-443C-879D-B6AA6F5A9283"
    Friend Const ITradeStep_GUID As String = "00654975-7893-4721-9609-37D5C7BD6490"

    ''' <summary>
    ''' INSBrokerage_GUID is unrelated in value to the IBroker entries above, despite the similar
    ''' word in its name.
    ''' </summary>
    Friend Const INSBrokerage_GUID As String = "1A240F9A-62BF-46A0-9CA9-AD5C70037134"
    Friend Const IWindowInfo_GUID As String = "AFD96216-A6ED-4370-A3E2-545ABA7867C2"
    Friend Const IProfitData_GUID As String = "E40F8D17-72CD-4AE5-92E6-F880032F57C3"
    ''' <summary>
    ''' ICommandProcessor_GUID and enuCommandId_GUID further down are separate values. Changing
    ''' either leaves the other untouched.
    ''' </summary>
    Friend Const ICommandProcessor_GUID As String = "93153DBB-37C0-4725-B042-5EAFDD9C6B87"
    Friend Const IOTListBoxOwnerDrawn_GUID As String = "78C50F28-65A4-4840-8E38-917371B2CA70"
    ''' <summary>
    ''' INSINIGUID keeps the bare GUID ending inside a block that otherwise uses _GUID. Visual Basic
    ''' ignores case in names but not underscores, so INSINI_GUID would be a different, undeclared
    ''' name.
    ''' </summary>
    Friend Const INSINIGUID As String = "B26EEA6C-D174-400C-9620-57E78EF0E959"
    Friend Const IVTUserInterface_GUID As String = "CB45E319-1A94-4898-8478-9E4A446B879E"
    Friend Const IWorld_GUID As String = "00F9A106-F6ED-453E-9149-BCCCA51A760F"
    Friend Const IOmniScans_GUID As String = "2A048A4D-4490-4776-9D6C-879CE887E3AE"
    Friend Const IDataServer_GUID As String = "7F7DFED0-531A-49AC-A2EC-883CDB600476"
    ''' <summary>
    ''' IVTMDIMainUI_GUID, IVTMDIMainUIPopup_GUID and IVTMDIMain_GUID are three separate values. The
    ''' UI and Popup parts of the names do not derive them from the base entry.
    ''' </summary>
    Friend Const IVTMDIMainUI_GUID As String = "39396D15-60A9-4485-B153-C42DD6545FF1"
    ''' <summary>
    ''' This value uses lower-case hex, as several others in this list do. Guid parsing ignores
    ''' case, so it names the same GUID as its upper-case spelling. A case-sensitive string
    ''' comparison against an upper-case copy would still treat the two as different, so compare
    ''' these as Guid values, not as text.
    ''' </summary>
    Friend Const IVTMDIMainUIPopup_GUID As String = "92DC9CE2-9A9F-4f19-ADAC-076890182141"
    Friend Const IVTMDIMain_GUID As String = "E55E805C-88E1-4C1C-B167-6F5C7955B538"
    Friend Const IVTEXE_GUID As String = "EFFBACEB-5F74-45B4-8A4A-BCDEE3CE9F51"
    Friend Const IVTLaunch_GUID As String = "17F780A8-9FE1-4C21-B7A9-52B428F6A680"
    ''' <summary>
    ''' This entry's third group is lower-case while the rest is upper-case. A case-sensitive search
    ''' for the upper-case spelling will miss it, so search case-insensitively when checking whether
    ''' a value is already in use.
    ''' </summary>
    Friend Const IVTWalkForward_GUID As String = "A83B538F-1535-41c5-BAC4-881D30985052"
    Friend Const IOptionContract_GUID As String = "20FAA011-8298-4F38-806C-5021CC70F7D8"
    Friend Const IOptionable_GUID As String = "83E7B178-D0C4-49BE-B8C2-F35F7D1B0A39"
    Friend Const IOptionsManager_GUID As String = "7D5CE261-2CFD-4352-A5F3-B4753DB0FDA9"
    ''' <summary>
    ''' IPositionHistCollection_GUID, IPositionHistoryList_GUID and IPositionCollection_GUID have
    ''' overlapping names but three unrelated values.
    ''' </summary>
    Friend Const IPositionHistCollection_GUID As String = "0C7BF72E-9907-438E-AEDE-961C1111B9DB"
    Friend Const IPositionManager_GUID As String = "6446FB00-D506-4D39-9A55-FDCFD0ED76D8"
    ''' <summary>
    ''' IOmniDataDownload_GUID, IOmniDataBatchDownload_GUID and IOTDownloadGUID among the earlier
    ''' entries are independent. The Batch variant is not derived from the single one.
    ''' </summary>
    Friend Const IOmniDataDownload_GUID As String = "0642EEAA-358E-4A68-9C9E-99F078C8A0C7"
    Friend Const IOmniDataBatchDownload_GUID As String = "316BC0B0-F95B-41DA-9C34-9376AD80216B"
    ''' <summary>
    ''' All three IEasySetup entries carry a lower-case third group, so the case-insensitive search
    ''' described above applies to them when checking for reuse.
    ''' </summary>
    Friend Const IEasySetup_GUID As String = "2805AC06-A29C-4ebc-80BC-A28A07A678FB"
    Friend Const IEasySetupColumn_GUID As String = "8E61BC6F-59D9-4a49-B740-AE42DD20F96C"
    Friend Const IEasySetupManager_GUID As String = "F2E68601-7344-4d2a-A4F4-20379DF73C8B"
    ''' <summary>
    ''' The CSFData class ID and interface ID on the next constant form one pair and must stay
    ''' different from each other.
    ''' </summary>
    Friend Const CSFDataClassID As String = "44DD98AF-E44F-4479-BC75-7938928D29FC"

    ''' <summary>
    ''' Visual Basic matches identifiers without regard to case, so CSFDataInterfaceId written at a
    ''' use site resolves to this constant just as CSFDataInterfaceID does.
    ''' </summary>
    Friend Const CSFDataInterfaceID As String = "B3BDCF8C-BE14-4F51-A569-0E52D48374A8"

    ''' <summary>
    ''' The enumeration identities start here. They share one pool of uniqueness with the interface,
    ''' class and record IDs, so a value reused from any other entry in this module collides just
    ''' the same.
    ''' </summary>
    Friend Const enuAccountValues_GUID As String = "8D84F6F3-B14A-4CA2-93FA-B405FEC57FE2"
    ''' <summary>
    ''' Entries in the enumeration block are not sorted alphabetically, so check the whole module
    ''' before adding an entry. A duplicate name is a build error, but a duplicate value is not.
    ''' </summary>
    Friend Const enuBarPos_GUID As String = "A4608439-C1E7-442D-B1DF-2FA9197E537A"
    Friend Const enuBrokerService_GUID As String = "B3B8132E-3207-4E6C-B97D-A3C0CF229F70"
    Friend Const enuBasketType_GUID As String = "5034CD66-4766-44BB-9FD9-D712BB362FA3"
    Friend Const enuBoxStyle_GUID As String = "06745475-B1A7-4537-B811-264F8F42FFFD"
    Friend Const enuCalculationMethod_GUID As String = "DE614370-BB39-4C13-B6E1-F56801C783C0"
    Friend Const enuBrokerHistory_GUID As String = "8B42E2AE-399B-44D2-8057-41D5B5AB7A73"
    Friend Const enuCalculationType_GUID As String = "E8D09106-ED90-4BEF-A242-9794D2426863"
    Friend Const enuChartColorScheme_GUID As String = "1451DCF8-0A16-4925-A5BE-34DD146C2016"
    Friend Const enuChartField_GUID As String = "21976BE0-C4B8-416A-802E-34191618ABD3"
    Friend Const enuDataChangedType_GUID As String = "1AEF80EF-BD59-406C-AF33-9A3341AF1706"
    Friend Const enuDPCalculationType_GUID As String = "7AE4F97C-3CB5-435F-B1CD-8A9E5A760EE0"
    ''' <summary>
    ''' enuErrorCode_GUID and enuValidationError_GUID in the Account/Order/Position region are
    ''' separate values, despite both names mentioning errors.
    ''' </summary>
    Friend Const enuErrorCode_GUID As String = "AB8B494E-6720-4E00-8934-F71A3D0CADAC"
    Friend Const enuFieldType_GUID As String = "A9DD0761-3546-44CD-A243-A13E5863A761"
    Friend Const enuGraphProp_GUID As String = "9EA2BCF1-C7FE-44E3-9E6F-47F691FC14FE"
    Friend Const enuGraphType_GUID As String = "17FFF827-ECD5-4988-AC10-C40A87EF24F6"
    ''' <summary>
    ''' enuAITrain_GUID sits between graph and chart entries. Moving lines around within the module
    ''' changes no value, because each constant stands alone.
    ''' </summary>
    Friend Const enuAITrain_GUID As String = "8AEED0C5-2D5D-44F7-95F7-A3ED814172B6"
    Friend Const enuChartType_GUID As String = "6C195280-A7FD-4127-9166-1300817AE1C4"
    Friend Const enuDirection_GUID As String = "D1D3B71D-0F92-49BE-B3B1-463A10A6DE50"
    Friend Const enuDPConfirmation_GUID As String = "35F7799E-D3B8-4EA1-B2FA-87540905ABCB"
    Friend Const enuField_GUID As String = "39EE6694-0A79-481A-ACF8-0B5959705573"
    Friend Const enuFillStyle_GUID As String = "B94BCCFD-EF7C-44A6-A06C-872C3E20709B"
    Friend Const enuKeyMasks_GUID As String = "B2395F96-B3F7-451F-93B9-42159453BEF2"
    Friend Const enuLineStyle_GUID As String = "B2694011-5A70-4011-B62D-31355B787DE7"
    Friend Const enuIndicatorType_GUID As String = "1837F443-90AD-4532-B398-C8AE78238179"
    Friend Const enuLineFlags_GUID As String = "C092F305-4075-4B76-8A81-B5D31AB3C586"
    ''' <summary>
    ''' This entry and the three after it use an enum prefix, not enu. The compiler treats enu and
    ''' enum as different text, so enuAcceptableSignals_GUID would be an undeclared name.
    ''' </summary>
    Friend Const enumAcceptableSignals_GUID As String = "CAD06B82-7050-4F96-8D20-8486962809A1"
    Friend Const enumCalculationArrayType_GUID As String = "49403EB4-3864-458E-A83D-5ED1D402818E"
    Friend Const enumNotifyPriority_GUID As String = "7AEC5021-ABDD-4B6C-B753-FC119A491EE7"
    Friend Const enumRunType_GUID As String = "0E68E577-BF71-4501-B31E-E33296B735B7"
    Friend Const enuMode_GUID As String = "E39CD6A9-472A-4454-886B-265670F9357A"
    Friend Const enuMouseButtons_GUID As String = "0524E39B-6C67-44CE-86B4-5585DAF07BAD"
    ''' <summary>
    ''' enumShutdownMethod_GUID uses the enum prefix again, as does enumVBAScriptType_GUID a few
    ''' lines down. Mixing prefixes within one block changes no value.
    ''' </summary>
    Friend Const enumShutdownMethod_GUID As String = "4B050A05-7982-4E0A-8110-FB10F569E274"
    Friend Const enuNeuralNetworkPass_GUID As String = "8F86969C-3039-4171-810D-C14D07BECD4D"
    Friend Const enuAnalyzedStrategies_GUID As String = "D7F70319-8C4D-459E-8C0C-70A314A90E1B"
    Friend Const enuOrderModification_GUID As String = "929A1F12-F338-4B85-A1F6-BE1FB050C406"
    Friend Const enuOrderTransactions_GUID As String = "32C0F3F5-14B6-4B11-934E-9691ACD13DBB"
    ''' <summary>
    ''' enuMousePointers_GUID and enuMouseButtons_GUID above are separate values, as are the
    ''' INSMouse entries near the top.
    ''' </summary>
    Friend Const enuMousePointers_GUID As String = "E01A58C7-896F-463D-B596-330701011F6E"
    Friend Const enumVBAScriptType_GUID As String = "96DF3886-23F7-455E-B494-88DED9CBF4EB"
    Friend Const enuNSTimeZone_GUID As String = "3DE5265A-1447-4801-8FF7-AFE24AA0E4EF"
    Friend Const enuParamType_GUID As String = "56076811-A41B-4BB8-9ACE-48BE94FDB997"
    Friend Const enuPatternPower_GUID As String = "A5B40748-4EA8-461B-9707-AC2934234F43"
    Friend Const enuPCDChartZone_GUID As String = "2075558B-2DB7-45D8-AC33-95C8505DC2C7"
    Friend Const enuPeriodicity_GUID As String = "3A46D759-4BFE-4B48-845F-6EEC40420A94"
    Friend Const enuPlotScale_GUID As String = "F0F2F524-1123-41B4-8B7A-04DD00522AD7"
    Friend Const enuPriceScalePosition_GUID As String = "EB993F5A-87E2-4DED-A83A-01FAFF20ECF7"
    Friend Const enuPriority_GUID As String = "9A07815E-5C01-4EC6-902A-62B69B9C039B"
    Friend Const enuReportTypes_GUID As String = "E2B7B76B-0DB5-4C38-A640-2504D4A3E4C2"
    Friend Const enuPlaceOrderResult_GUID As String = "085246C3-18CF-40CA-AFD4-F0DB0965DEA9"
    Friend Const enuPCDDrawMode_GUID As String = "4B81FF88-3A04-4BFC-B492-8814B286054C"
    Friend Const enuPlotType_GUID As String = "CD3969E8-2812-4AF5-A797-5A9DC7E6EFAC"
    Friend Const enuRecalcChart_GUID As String = "31F43C97-89A1-4BB6-BC78-60121832E8F6"
    ''' <summary>
    ''' enuRTStatistic_GUID, enuRTStatusCode_GUID and enuRTStartup_GUID share the RT stem but hold
    ''' three unrelated values.
    ''' </summary>
    Friend Const enuRTStatistic_GUID As String = "78DBADE0-B9C6-40A2-A80F-B19E9B343788"
    Friend Const enuService_GUID As String = "E389BDDF-5D4F-47E6-910C-D87F3948EC6A"
    Friend Const enuSignalSign_GUID As String = "7485F79C-FCF2-424D-BB0C-8D540E22D2C7"
    Friend Const enuSymbolClass_GUID As String = "9E7CD3C4-24F6-45AC-9A61-145F074D69B2"
    Friend Const enuSystemClass_GUID As String = "081AA8C0-E37A-4197-9715-8F87D3146BC8"
    ''' <summary>
    ''' enuTargetMode_GUID and enuTargetMethod_GUID on the next line differ only in the last word of
    ''' their names. Their values are unrelated, and both have lower-case third groups.
    ''' </summary>
    Friend Const enuTargetMode_GUID As String = "466A5D91-9E5D-49a4-995E-D924083C0402"
    Friend Const enuTargetMethod_GUID As String = "CCAC30DF-5E03-44b4-8727-26000B05452F"
    Friend Const enuTerm_GUID As String = "59D92AEC-BC7E-4047-9E97-9B8C41CC7609"
    Friend Const enuSystemSignalsMethod_GUID As String = "9C713B4D-FADC-4A6E-B06C-DDCB41A07355"
    Friend Const enuTextAlign_GUID As String = "E2C73437-F376-4165-B227-FFBD71B6450C"
    Friend Const enuTrackType_GUID As String = "B27F0DDC-146A-4883-BDF0-30B8A03588B5"
    Friend Const enuVotingStrategy_GUID As String = "EB163A1F-271A-472F-98D9-DE25C6AF8632"
    Friend Const enuZOrder_GUID As String = "211FE66B-34DD-4DE3-B14F-58910251DFB1"
    Friend Const enuOrderTimeFrame_GUID As String = "9CB909ED-B300-488C-AC39-12EEB921FCE0"
    Friend Const enuPatternDirection_GUID As String = "118AF182-8935-4593-AB24-D4A5212A2D51"
    Friend Const enuPatternType_GUID As String = "72BADA4D-A698-4C4A-A87F-20A217DE0534"
    Friend Const enuPCDPalette_GUID As String = "642D8216-66E0-473F-A738-055C8DA84EF1"
    Friend Const enuPCDGraphMode_GUID As String = "14B4565B-5371-4438-8365-2321E012A4F8"
    Friend Const enuPriceUnit_GUID As String = "1EF80332-C809-4D52-BF0A-F8A8290D8AFD"
    Friend Const enuMoneyZoneUnit_GUID As String = "4AF14D94-8CA0-4F39-8F31-48B32CA5DDDF"
    Friend Const enuMoneyZoneHistorical_GUID As String = "BC6BCB8D-075B-4A09-B0FE-28E6CEAA93A4"
    Friend Const enuRTStartup_GUID As String = "EFDC2E80-EF31-44B0-8198-88A4F47BCD7D"
    Friend Const enuSignals_GUID As String = "EBE02C23-E902-4F3D-922A-DD5261068F15"
    Friend Const enuSymbolType_GUID As String = "9583769F-D979-482D-BE12-559AC30D75D9"
    Friend Const enuSystemPlotType_GUID As String = "DE65AA8E-2716-4051-8168-23237A545648"
    Friend Const enuTextFormat_GUID As String = "6770648B-600B-49D7-8C4A-29123F2C3DC7"
    Friend Const enuVBACompileProject_GUID As String = "4AAD142F-2E4D-4E11-838E-8469459D7B2F"

    ''' <summary>
    ''' ScrollDirection_GUID has no enu prefix, unlike the entries around it. Names here follow no
    ''' enforced pattern, so search for more than one prefix style when looking for an entry.
    ''' </summary>
    Friend Const ScrollDirection_GUID As String = "CC527C95-564B-48B7-A66C-2450E02FF0C2"
    Friend Const enuRTStatusCode_GUID As String = "28E3DB36-5262-4BBC-877F-1BBC39F3D177"
    Friend Const enuStops_GUID As String = "AA506FE4-562E-4491-8626-DC049F0213F3"
    Friend Const enuSystemPalette_GUID As String = "F119CF24-AFCF-4D58-BFD5-87FFDD061A9C"
    Friend Const enuTestPeriodType_GUID As String = "4C9276EA-BF91-43D3-B339-2790D1AF66F5"
    Friend Const enuUnitType_GUID As String = "A8ADF287-8275-4527-A03D-68A658A91D00"
    ''' <summary>
    ''' GivenProperty_GUID also lacks the prefix its neighbours use. Its value is as independent as
    ''' any other in the module.
    ''' </summary>
    Friend Const GivenProperty_GUID As String = "70ECD7DF-0AD2-4FFC-9200-B03D77A9E6F8"
    Friend Const enuGlobalCurrencyIndicator_GUID As String = "A2C1A004-EE06-4055-A2FA-2B42F6666021"
    Friend Const enuSimulationPeriod_GUID As String = "F7297D5A-8476-4511-82AA-9CB992851E8B"
    Friend Const enuSymbolSource_GUID As String = "C7DB4CDF-46B9-4DAB-AC41-8FBDDB6D9722"
    Friend Const enuAllocationMode_GUID As String = "37B05EA8-793D-4596-A2A4-71FC2040804E"
    Friend Const enuPositionUnit_GUID As String = "C0E8E9FD-4A00-4807-9BEF-957E424D7024"
    Friend Const enuCommandId_GUID As String = "113F6971-B18D-4E31-97B8-7A5133602CB1"

    Friend Const enuProfileMode_GUID As String = "3E165A30-00EB-42C0-ABFF-8B2C5E930289"
    Friend Const enuProfileType_GUID As String = "B91EBD50-43FD-4ED5-8061-22D01F2BBAF6"
    Friend Const enuEntryCalcOptions_GUID As String = "12B69EF6-9EB0-40CB-A8FA-D23B3B78FBBF"
    Friend Const enuOwnerDrawn_GUID As String = "49DB18E0-DAF3-4DD7-9832-DD1BAF2C1B0B"

    Friend Const enuDrawCommand_GUID As String = "A48302E3-3913-4F7C-80AB-89BF6A0923B3"
    Friend Const enuScanList_GUID As String = "33D1B63A-EA6F-4958-98A6-13381C370B01"
    Friend Const enuSymbolCommand_GUID As String = "A9929EDC-67E8-48D4-9662-1F6E0C3C98F6"
    Friend Const enuSymbolTestPriority_GUID As String = "53759BA9-5446-457F-934F-DA1069B47DD8"
    Friend Const enuProcessRequire_GUID As String = "9F0B0C62-5779-4C8D-977F-B453F31D5D83"
    Friend Const enuReleaseType_GUID As String = "1F4C94A1-BFB7-4777-824F-5E1594E96196"
    ''' <summary>
    ''' enuLockType_GUID and enuReleaseType_GUID on the line above are two values. Neither is
    ''' computed from the other.
    ''' </summary>
    Friend Const enuLockType_GUID As String = "D43527F0-29B4-4E30-A0D4-8B34B10635C2"
    Friend Const enuPortSimCompareField_GUID As String = "D2F7F869-C349-4FFA-9101-63CC20061BF2"
    ''' <summary>
    ''' This is a different type from enuPortSimCompareField_GUID on the line above, despite the
    ''' shared stem, and carries its own value. Picking the wrong one of the two binds to the other
    ''' type.
    ''' </summary>
    Friend Const typePortSimCompareField_GUID As String = "212556F4-E14E-44DF-94D1-4E411165AAC6"

#Region "Account/Order/Position"
    ''' <summary>
    ''' Region markers only fold the code in the editor. They change no value and mean nothing to
    ''' any caller.
    ''' </summary>
    Friend Const enuAccountType_GUID As String = "E790CB1D-AF44-485A-ACD1-56680E671678"
    Friend Const enuAlertStatus_GUID As String = "9AD57600-3CA5-4983-8074-0BB719987C55"
    Friend Const enuAlertType_GUID As String = "4472C8EF-01D6-48CA-AA09-766C0B61D1CE"
    Friend Const enuAnalysisChangedType_GUID As String = "732541E1-6D9C-47BA-96F2-694816ED8E65"
    Friend Const enuCheckState_GUID As String = "E88BCFB9-FDAE-4F7A-9B3D-4217A30B4DA2"
    Friend Const enuCommissionReference_GUID As String = "D5A0930F-03D1-4096-9F7E-A3782C5E0C7A"
    ''' <summary>
    ''' enuBadTicksFilter_GUID has a lower-case third group. It parses to the same Guid as its
    ''' upper-case spelling, but a case-sensitive text search in upper case will not find it.
    ''' </summary>
    Friend Const enuBadTicksFilter_GUID As String = "B9AE5902-35EC-4b5a-AC75-369FD9B61FC3"
    Friend Const enuTemplateTarget_GUID As String = "68732221-1CD1-4DD1-89EA-5E3C39432DE6"
    Friend Const enuOptionsClass_GUID As String = "802AE080-3D9D-494C-95B7-6A6FFDB1D216"
    Friend Const enuConditionType_GUID As String = "545F21F5-E82B-474E-92F9-1FF56CD3F5D7"
    Friend Const enuEntryType_GUID As String = "41B09CE7-2461-489A-8C1D-239B05F25A97"
    Friend Const enuMarketSide_GUID As String = "5BD7B5D7-8EFE-48A8-BF25-279E2C74EA30"

    ''' <summary>
    ''' The four enuFulcrum entries here and enuFulcrumProp_GUID further down are five separate
    ''' identities. They are also apart from IFulcrum_GUID, IFulcrumManager_GUID and
    ''' IFulcrumNotify_GUID among the interface entries.
    ''' </summary>
    Friend Const enuFulcrumArmedRule_GUID As String = "37BEFFCA-CE9B-4A2C-9284-66982D96619C"
    Friend Const enuFulcrumTradeRule_GUID As String = "C89702C8-B989-4AF5-ADE1-3D817CD8D1CB"
    Friend Const enuFulcrumTradeCondition_GUID As String = "881D401D-FF8F-41AC-ACDD-3102BB0C0DDA"
    Friend Const enuFulcrumState_GUID As String = "14608BEA-4127-4D1E-B310-C2CFFC17BFBC"

    Friend Const enuPositionType_GUID As String = "450DD528-66D2-47EF-99C1-834DA40869F6"
    Friend Const enuOrderClass_GUID As String = "E400DFC4-A43B-424C-89C8-BD74EA97A844"
    Friend Const enuOrderAction_GUID As String = "F374D56F-6461-45CA-99DE-76490B4B6FAE"
    Friend Const enuOrderEvent_GUID As String = "ABD50B20-B6B2-455A-8E48-D5964335571E"
    Friend Const enuOrderType_GUID As String = "5B524E75-BF1F-46F6-A78E-59207B85FCF8"
    Friend Const enuOffsetDirection_GUID As String = "5AFA8BC1-FFED-44F6-B84D-65AE30A7B860"
    Friend Const enuOffsetUnit_GUID As String = "8F85CF77-E7A0-4DA4-93FC-9D584FC376A2"
    Friend Const enuTradeType_GUID As String = "67074581-A389-4B5E-8913-1CA2AC9A9CCA"
    Friend Const enuSDKCollectionType_GUID As String = "B84F564B-54F9-4441-A0D8-77E6EE035E7C"
    Friend Const enuTaxType_GUID As String = "BD5D6DD8-632A-4E32-A7EE-A1CA1C59EFF8"
    Friend Const enuTimeInForce_GUID As String = "01842576-207F-43DF-9964-B5F680699BDD"
    Friend Const enuTransactionType_GUID As String = "EC1E3317-A846-4F60-923D-0515B9801D6A"
    ''' <summary>
    ''' enuTSType_GUID and TypeTSQuote_GUID further down share the TS letters only. Their values
    ''' have no link.
    ''' </summary>
    Friend Const enuTSType_GUID As String = "D4EB31DF-B1F6-4A91-9129-AD3D23A3352F"
    Friend Const enuValidationError_GUID As String = "829163C1-23E6-4374-8985-B3C3CBA4BF81"
    Friend Const enuVirtualType_GUID As String = "575A062B-FDEC-4BD3-B7A8-246AD688D700"
    Friend Const enuVolumeType_GUID As String = "34082813-EBAE-4C64-94C5-780B989CE492"
    ''' <summary>
    ''' TypeAccountTransaction_GUID and TypePositionTransaction_GUID, just after the region end, are
    ''' two unrelated values, even though both names end in Transaction.
    ''' </summary>
    Friend Const TypeAccountTransaction_GUID As String = "B4224CEC-3B32-4B03-A091-F225C2E106B0"
    Friend Const TypeAccountCommission_GUID As String = "CE8D1ABE-9893-4CA8-B749-4977722D6067"

#End Region
    Friend Const TypeLevel2Quote_GUID As String = "03C0EF6C-472E-4523-BF32-FD87C73F5AEB" ' Add Level2Quote
    Friend Const TypeOrderDetails_GUID As String = "B234823E-80E9-4007-814A-A9FD9F29597F"
    Friend Const TypePositionTransaction_GUID As String = "9C37A363-BBFA-4E55-B8F8-BB3F1A18E83C"
    ''' <summary>
    ''' TypeQuote_GUID, TypeTSQuote_GUID and TypeQuoteInfo_GUID further down are three separate
    ''' values. The shared word Quote ties them only by name.
    ''' </summary>
    Friend Const TypeQuote_GUID As String = "12A6B913-D9CD-4A01-91FF-288E9F24A6CA"
    ''' <summary>
    ''' TypeTradePlanState_GUID and ITradePlanState_GUID share a stem but name two different types
    ''' with different values. The Order, Virtual and Fulcrum variants further down are three more
    ''' separate identities.
    ''' </summary>
    Friend Const TypeTradePlanState_GUID As String = "F372F5C6-74E5-43F3-8CFF-7D3B44031C49"
    Friend Const TypeStopInfo_GUID As String = "CA31EBE8-7DC6-4343-8B9C-8FFDBD41C816" ' Add StopInfo
    Friend Const TypeTSQuote_GUID As String = "FA291E22-0271-4E09-9BB8-F21AF7A193FC"
    ''' <summary>
    ''' TSTATS_GUID is written entirely in capitals. Because Visual Basic names ignore case,
    ''' Tstats_GUID at a use site names this same constant, and TypeSysStats_GUID below is a
    ''' different one.
    ''' </summary>
    Friend Const TSTATS_GUID As String = "D003CCC9-4C05-4601-AF56-81F234FB8755"
    ''' <summary>
    ''' tTrendLine_GUID uses a lower-case t prefix, as do tSymbol_GUID and tScale_GUID below. That
    ''' prefix is spelling only and does not group these values in any way the compiler sees.
    ''' </summary>
    Friend Const tTrendLine_GUID As String = "A3A71A34-CF27-4879-B8E2-A7D76B7A1A30"

#Region "PNF constants"
    ''' <summary>
    ''' TypeOrderRec_GUID and TypeOrderDetails_GUID above are two separate values, despite the
    ''' shared Order stem.
    ''' </summary>
    Friend Const TypeOrderRec_GUID As String = "58BFC468-128A-4665-BB21-D2C62F07C1EA"
    Friend Const TypePatternData_GUID As String = "85428A42-F5EE-43A6-998D-5B0CA45094B5"
    Friend Const TypePlotTemplate_GUID As String = "B188DD99-B8F5-43D5-BEDE-E078841847EE"
    Friend Const TypeSymbolInfo_GUID As String = "6E005544-1BA0-4381-B5BA-8DA746D9B69A"

#End Region

#Region " Results Types GUIDs "
    ''' <summary>
    ''' TypeResult_GUID and TypePatternResult_GUID are distinct. TypePatterinfo_GUID and
    ''' TypePatternData_GUID elsewhere in the module are two further separate entries.
    ''' </summary>
    Friend Const TypeResult_GUID As String = "A38CB4D3-8639-42EF-879D-F0F856164CF2"
    Friend Const TypePatternResult_GUID As String = "3F910405-2B3F-439A-ABC5-7E9E82CA2883"
    Friend Const TypeAnalyzeSettings_GUID As String = "B74B8054-C039-4C74-9F5E-23031D9F9073"

    Friend Const tSymbol_GUID As String = "79E27AB5-BBF2-421A-BD5D-865EC2D4FC50"

    Friend Const TypeSysStats_GUID As String = "A7E6B2D4-A892-4BA4-A590-61030E5FFFEB"

    Friend Const TypeTradeCommissions_GUID As String = "F14D96B8-064F-4C00-ADCD-7A7CE4009CD5"

    Friend Const TypeProfitBaseFields_GUID As String = "40788A5C-D839-4C25-BF06-631E0C513EE9"
    Friend Const TypePlaceOrderDetails_GUID As String = "2C24C23E-640D-4771-AA34-49A9083A2F2C"

    Friend Const TypeExitInfo_GUID As String = "79F0E187-5524-45ED-B3C5-3A6BA4015E3A"
    Friend Const TypePositionInfo_GUID As String = "AA67C509-1180-47A9-AC2C-A5410B1B7CA1"
    Friend Const TypeSimulationParams_GUID As String = "57A5AA32-7356-48B1-A2C1-607C5FBF983E"

    ''' <summary>
    ''' TypeStrategyFinderSettings_GUID and TypeHotStrategyFinderSettings_GUID further down differ
    ''' by the word Hot only, and they hold unrelated values.
    ''' </summary>
    Friend Const TypeStrategyFinderSettings_GUID As String = "5F2B92C9-5637-436C-9983-8DB681B242CF"

    Friend Const TypeStrategyRecord_GUID As String = "A4704E57-6E96-4D44-8476-D10B8D8800E7"

    ''' <summary>
    ''' tScale_GUID and TypeUserScale_GUID on the next line are two identities. The second is not
    ''' derived from the first.
    ''' </summary>
    Friend Const tScale_GUID As String = "9A37001D-77B5-470F-9335-D8D06075DF13"
    Friend Const TypeUserScale_GUID As String = "28FD7985-C9EC-4BBA-998E-454507B0776B"

    ''' <summary>
    ''' enuGroupVotingMethod_GUID sits in this region beside a Type entry. Region captions do not
    ''' limit what kind of entry a block holds.
    ''' </summary>
    Friend Const enuGroupVotingMethod_GUID As String = "BA0F793E-5F37-4A4D-AE0A-55967E6E40EE"
    Friend Const TypeGroupTraderSettings_GUID As String = "1B6C3104-7647-48AF-A345-9417249EDBE3"

    Friend Const enuTrendlineLineProp_GUID As String = "B0AFAA79-4259-45C6-84DE-7A58CE52B883"
    Friend Const enuTrendlineProp_GUID As String = "4BB2F845-E591-4560-9C40-2B7A5924F484"


    Friend Const enuFulcrumProp_GUID As String = "59325B61-D64A-4A0B-8FA4-54B887519E50"

    Friend Const TypePoint_GUID As String = "AB47B3EE-8B69-412D-BFE9-98DCC9943C32"

    ''' <summary>
    ''' t_RTFieldChange_GUID has an underscore after its t prefix. Visual Basic ignores case but not
    ''' underscores in names, so tRTFieldChange_GUID would not resolve to this constant.
    ''' </summary>
    Friend Const t_RTFieldChange_GUID As String = "4F589D0F-0C18-40EE-8EF7-DA1E741C9E5A"
    Friend Const TypeBarInfo_GUID As String = "9B111FEB-F5BF-4BB2-BF1D-165C8DCE30DA"
    Friend Const TypeQuoteInfo_GUID As String = "1F48388B-E4B4-44AD-A63B-A8A6995C0EBF"

    Friend Const enuChartSpeed_GUID As String = "11979C9A-CCF3-4919-9EAC-7D604D344F74"

    ''' <summary>
    ''' This name differs from enuTradeType_GUID by one letter, yet it is a separate identity with
    ''' its own value. Using one in place of the other binds to the other enumeration.
    ''' </summary>
    Friend Const enuTradeTypes_GUID As String = "DBBBE2E5-9312-40CD-924E-D578B8A9E6B4"
    Friend Const enuListRunOptions_GUID As String = "ECC6B5EC-47CF-4CD3-B7C4-34EE9A4542FD"
    Friend Const enuStrategyExitType_GUID As String = "A8D095F4-EB7C-4A26-83D7-69BE90039123"
    Friend Const enuStrategyOptimizationType_GUID As String = "D187A064-327C-4D30-8A83-429520C6F8BE"

    ''' <summary>
    ''' The five TypeHotStrategyFinder entries, counting TypeHotStrategyFinderRunResults_GUID after
    ''' the blank line, are separate values. None is computed from another, so changing one leaves
    ''' the rest alone.
    ''' </summary>
    Friend Const TypeHotStrategyFinderSettings_GUID As String = "21BF7FB9-375B-4EDE-92B6-F26E63D4E8CF"
    Friend Const TypeHotStrategyFinderStats_GUID As String = "242DFA7B-4D33-44C3-A2AF-337DFAE5BD23"
    Friend Const TypeHotStrategyFinderResults_GUID As String = "3F9CD3D9-E951-4D12-AD65-02EA7A3BE46B"
    Friend Const TypeHotStrategyFinderBin_GUID As String = "FFFC77EF-5B21-4E21-A671-C049C48EE5DC"

    Friend Const TypeHotStrategyFinderRunResults_GUID As String = "F80BD89E-1582-438E-9458-8931779736D5"

    Friend Const enuPivotPointType_GUID As String = "11380753-9BAA-4F41-B610-1D8C4A9E5346"

#End Region

    ''' <summary>
    ''' TypeSortRecord_GUID and enuSortType_GUID sit outside every region. Their place after the
    ''' region end has no effect on their value or scope.
    ''' </summary>
    Friend Const TypeSortRecord_GUID As String = "75C2471A-2654-4EA1-AEA9-9C40A2BE6663"
    Friend Const enuSortType_GUID As String = "C21B7D28-E694-4587-BBB9-D74EB5D3CCEA"

#Region " Equity test COrder and COrderStrategy GUIDs "
    ''' <summary>
    ''' Each entry in this region is a single value with no matching interface partner in this
    ''' module, unlike the CBaseLib, CGlobals and CSFData pairs.
    ''' </summary>
    Friend Const COrderStrategy_GUID As String = "D9F5C970-CB5C-4DEC-8B4C-5CA72E0772F7"
    Friend Const COrderTradePlan_GUID As String = "16E6776E-1BCE-426E-8560-5600182116CB"
    Friend Const CEquityParameters_GUID As String = "0DBC81EF-01A3-4E0F-959E-BC3B7A8D1466"
    Friend Const CEquityOrder_GUID As String = "DF510548-61BA-4A8A-B6B5-D5179A5EC03C"
    Friend Const CEquityStatistics_GUID As String = "DF46F0BA-FC07-40AE-B8D6-046D22AEDCA4"
    Friend Const CEquityRunDetails_GUID As String = "DB862690-3942-4579-86EF-5C8119DD4F1E"

#End Region

    ' =========================================================================
    Friend Const enuPrice_GUID As String = "8200F5E4-8FB4-43DC-B9A5-A8E4526EF915"
    ' ========================= Add enuFLGrid =========================
    Friend Const enuFLGrid_GUID As String = "5082BE3D-CF8F-4C1F-BEE4-111F39F9E54C"
    ' ========================= Add enuDeleteData =========================
    Friend Const enuDeleteData_GUID As String = "7EA2C028-199F-47E6-9417-94027A438354"
    ''' <summary>
    ''' TypeCCSymbol_GUID, tSymbol_GUID above and INSSymbolGUID among the interface entries are
    ''' three separate values.
    ''' </summary>
    Friend Const TypeCCSymbol_GUID As String = "2F7EBFDF-757F-4899-93DA-1FB60258C84F"
    Friend Const enuSignalAlertDirection_GUID As String = "2FC8213B-08D2-4DB6-9BC7-B0637C46E265"
    Friend Const TypePatterinfo_GUID As String = "7B427C35-9E32-4D0E-8593-24F72074CEC6"
    Friend Const enuImportType_GUID As String = "1FF8C83A-FE21-4370-B488-718FA3A8E702"
    Friend Const enuPitchforkProp_GUID As String = "6E013470-A404-4E08-8AFE-C762BAF1A6C7"
    ''' <summary>
    ''' enuOutRangeProp_GUID carries a lower-case third group, while enuPitchforkProp_GUID just
    ''' before it does not. Both parse to Guid values the same way.
    ''' </summary>
    Friend Const enuOutRangeProp_GUID As String = "6B81C796-A647-42d1-88C6-0D235819502C"
    'Option Curves
    Friend Const TypeOptionCurvesInfo_Guid As String = "F8D46C68-8FF5-45CB-A6CF-7F01DDCBE55F"
    ''' <summary>
    ''' The constant just above ends in _Guid, not _GUID. Visual Basic identifiers ignore case, so
    ''' the two endings are the same name to the compiler, and a second declaration spelled
    ''' TypeOptionCurvesInfo_GUID would be a duplicate.
    ''' </summary>
    Friend Const TypeTradePlanStateOrder_GUID As String = "E8D59C12-250D-47B9-A660-B72CB57C274C"
    ''' <summary>
    ''' The four TypeTradePlanState entries are declared apart: the base one among the Type entries
    ''' higher up and these three here. Search for the stem across the whole module when adding
    ''' another.
    ''' </summary>
    Friend Const TypeTradePlanStateVirtual_GUID As String = "AC69C52C-7415-4E14-9DC2-6EE9CA013415"
    Friend Const TypeTradePlanStateFulcrum_GUID As String = "4CA65402-ED0A-48C7-8723-14862623EBD8"
    ''' <summary>
    ''' enuHigherTimeframesMethod_GUID has a lower-case third group. Search for it
    ''' case-insensitively when checking a new value against the list.
    ''' </summary>
    Friend Const enuHigherTimeframesMethod_GUID As String = "01E86C52-54A5-4b38-9701-69EFA4D7DE9B"
    ''' <summary>
    ''' ctlBase_GUID, ctlNSListViewExtended_GUID and ctlVB6UserControlBase_GUID each hold one value.
    ''' This module has no separate interface or event entry for them, unlike frmBase below.
    ''' </summary>
    Friend Const ctlBase_GUID As String = "5B7286BD-43A3-431E-94BC-1DA794F9B4F0"
    Friend Const ctlNSListViewExtended_GUID As String = "D588FD42-1919-420A-A2E7-7F8E698BF8DF"
    Friend Const ctlVB6UserControlBase_GUID As String = "D967E1D3-38B9-4105-AE86-1A0274171DE7"
    Friend Const CEntryDetails_GUID As String = "DD651AA8-97EB-46F4-83DF-CD12C4628E98"
    Friend Const CChromosome_GUID As String = "99AE2600-E35D-4ABD-8D00-34426B2A10EF"
    Friend Const CPNFBox_GUID As String = "97B912B2-86A5-4C74-AB31-6DB55A3218F0"
    ''' <summary>
    ''' CPNFBox_GUID and CPNFColumn_GUID are two values. The PNF region higher up holds other,
    ''' unrelated entries.
    ''' </summary>
    Friend Const CPNFColumn_GUID As String = "B738332D-1A35-4211-9637-D9471EA69F14"
    ''' <summary>
    ''' This class ID, the interface ID and the event ID below must be three different values. They
    ''' line up with the class, interface and event string arguments of the ComClass attribute,
    ''' which does not accept one GUID reused across those roles.
    ''' </summary>
    Friend Const frmBaseClassID As String = "D8F375BA-17BD-4E13-B483-A11E4C5B89D0"
    ''' <summary>
    ''' The ComClass attribute takes its class, interface and event IDs by position, so the order in
    ''' which these three are passed, not their order here, decides which role each one fills.
    ''' </summary>
    Friend Const frmBaseInterfaceID As String = "7575EE31-7030-438A-A8F2-53888090084D"
    Friend Const frmBaseEventID As String = "8BE36FE5-BED9-4F75-90F4-E9672CF5811F"
    ''' <summary>
    ''' IWorldManager_GUID and IWorld_GUID among the interface entries are separate values. The
    ''' Manager suffix does not derive one from the other.
    ''' </summary>
    Friend Const IWorldManager_GUID As String = "8637370F-C398-4327-8F16-394BBB464F99"
    ' IF THIS GUID IS CHANGED, the files IPairTraderModule.cls & PairTraderModule.cls
    ' must also be changed to match this ID.
    Friend Const IPairTraderModuleBase_GUID As String = "736647BC-19F9-4ee2-BA51-787143C8FA22"

End Module
