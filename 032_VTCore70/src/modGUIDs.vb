' Holds project-wide Friend constants: file and DLL name fragments, and the COM class, interface
' and event identifiers for this project's classes, forms and controls. As Friend members of a
' module, they can be used by bare name anywhere in this assembly but not from outside it. The
' GUIDs are Const because attribute arguments, such as those of ComClassAttribute, must be
' compile-time constants. Changing one changes the identity that COM registrations and clients
' were built against. The three DLL name arrays run in parallel: each masProjectEnds entry is the
' ending shared by the entries at the same index in masProjectDLLs and masSystemDLLs.
Option Strict Off
Option Explicit On

Module modGUIDs
    'Project identification

    Friend Const PROJECT_ASSEMBLY_KEY As String = "V:\VB60\Dlls\Core.snk"

    ''' <summary>
    ''' Starts with a backslash, so it can be joined directly to a folder path that has no trailing
    ''' separator.
    ''' </summary>
    Friend Const OTMDB As String = "\VisualTrader.otd"

    ''' <summary>
    ''' ReadOnly stops the array variable from being reassigned, but its single element can still be
    ''' changed; arrays cannot be declared Const.
    ''' </summary>
    Friend ReadOnly msLanguageDll() As String = _
    {"\Dlls\VTLanguage70.dll"}

    ''' <summary>
    ''' Not ReadOnly, so both the array and its elements can be replaced at run time. Each entry
    ''' ends in a dot, leaving the rest of a file name to be appended. Index 0 pairs with
    ''' masSystemDLLs(0) and masProjectEnds(0).
    ''' </summary>
    Friend masProjectDLLs() As String = { _
        "OTIndi2005.", _
        "OTIndi2006.", _
        "OTIndi2007.", _
        "OTIndi2008.", _
        "OTIndi2009.", _
        "VTIndi30.", _
        "VTIndi40.", _
        "VTIndi50."}

    ''' <summary>
    ''' Same length and order as masProjectDLLs. For example, index 5 is "VTSystems30.", matching
    ''' "VTIndi30." there and "30." in masProjectEnds.
    ''' </summary>
    Friend masSystemDLLs() As String = { _
        "OTSystems2005.", _
        "OTSystems2006.", _
        "OTSystems2007.", _
        "OTSystems2008.", _
        "OTSystems2009.", _
        "VTSystems30.", _
        "VTSystems40.", _
        "VTSystems50."}

    ''' <summary>
    ''' Each entry is the common tail of the two name arrays at the same index. For example, index 0
    ''' "2005." ends both "OTIndi2005." and "OTSystems2005.", so these tails can be matched against
    ''' either family.
    ''' </summary>
    Friend masProjectEnds() As String = { _
         "2005.", _
         "2006.", _
         "2007.", _
         "2008.", _
         "2009.", _
         "30.", _
         "40.", _
         "50."}

    'project referenced GUIDs
    Friend Const CBookClassId As String = "D598A3F1-78FD-4967-A464-E74085C7C1DF"
    ''' <summary>
    ''' COM identity pairs follow: a class ID for the creatable coclass and an interface ID for its
    ''' default interface. Every value must be unique, or two types would claim one registry entry.
    ''' </summary>
    Friend Const CBookInterfaceId As String = "3C5027CF-FFA3-45CD-8684-DE0D6CCDF339"

    ''' <summary>
    ''' A third, event ID appears only for types that expose events to COM; it names their outgoing
    ''' source interface.
    ''' </summary>
    Friend Const CChartClassID As String = "377FC1B8-63FF-4F5F-BC95-9B9FA4BE9F69"
    Friend Const CChartInterfaceID As String = "172E5511-EA46-40F7-BD4B-BED4E7543654"
    ''' <summary>
    ''' Needed only while the class raises events through COM; dropping it removes the event
    ''' interface that COM clients sink.
    ''' </summary>
    Friend Const CChartEventID As String = "DF11F9A6-396B-48A5-9DF1-B655EEA5BBDD"

    ''' <summary>
    ''' Kept apart from the CChart GUIDs above; each class needs its own IDs even when the names are
    ''' alike.
    ''' </summary>
    Friend Const CChartTemplateClassID As String = "9090103B-EB20-461A-B5D6-9BD1166E27B3"
    Friend Const CChartTemplateInterfaceID As String = "DF92B53D-0EE4-447E-993E-88486D2700BA"
    Friend Const CChartTemplateEventID As String = "5FDD46AE-A4CC-4D99-AF8E-79312107AB97"

    ''' <summary>
    ''' This type has no event ID, so it exposes no events to COM clients through these constants.
    ''' </summary>
    Friend Const CChartTemplateMgrClassID As String = "8805D118-7A8B-418C-964C-AD6E80F861A8"
    Friend Const CChartTemplateMgrInterfaceID As String = "13D9239A-45C9-4ED5-B49A-9D55AE3184FC"

    ''' <summary>
    ''' Like the other pairs, the interface ID must differ from the class ID, since COM looks them
    ''' up in separate registry sections but tools report them by value.
    ''' </summary>
    Friend Const CCoreLibClassID As String = "72211DCA-FCE7-4C29-A480-FB8AEEFD8511"
    Friend Const CCoreLibInterfaceID As String = "EB86A134-297A-44FD-86B8-03E89EAA36BA"

    ''' <summary>
    ''' CPage and CBook use "Id" where most others use "ID"; VB names are case-insensitive, so these
    ''' cannot coexist with an otherwise identical name differing only in case.
    ''' </summary>
    Friend Const CPageClassId As String = "761229B5-9519-4658-950E-51F7F3DB24DF"
    Friend Const CPageInterfaceId As String = "D42749F1-1265-4B3C-A537-1CB450FC196D"

    Friend Const CSeasonalityClassID As String = "D7DA1D29-F009-41A1-B2A2-9AC71DF9612E"
    Friend Const CSeasonalityInterfaceID As String = "1220014B-EF4E-4225-822C-34ABCD52A788"

    Friend Const CSymbolImportClassID As String = "F553B987-B793-49CC-AE34-A8EBA96B6C86"
    Friend Const CSymbolImportInterfaceID As String = "BB910A1B-392E-444A-AD85-CB506CA74B09"

    Friend Const CTestingClassId As String = "D727F24E-0AEB-4C96-ACE4-C10B0B618893"
    Friend Const CTestingInterfaceId As String = "DD4A5546-C47C-4E61-9ED6-B2426E2F11B6"

    Friend Const CTransformMultiplierClassID As String = "BF9A4FAB-838B-41FA-8829-3AFBB0C8176C"
    Friend Const CTransformMultiplierInterfaceID As String = "ADEA4D83-18EE-4121-9C05-E092935D306B"


    ''' <summary>
    ''' The form identifiers start here; forms exposed to COM need a class and an interface ID just
    ''' as classes do.
    ''' </summary>
    Friend Const frmAboutClassID As String = "0BE2F7C7-35DC-447E-9F1C-A6C2AA48647F"
    Friend Const frmAboutInterfaceID As String = "73AB65CD-61B4-490F-A6D4-1D3AE0BD1527"

    ''' <summary>
    ''' Together with the two constants below, this makes a full triple for a form that raises
    ''' events.
    ''' </summary>
    Friend Const frmChartClassID As String = "C9A9F178-9821-4284-9687-B3E6130F249A"
    Friend Const frmChartInterfaceID As String = "74BDCF9A-799E-4A71-98ED-D24AC6A8FB37"
    Friend Const frmChartEventID As String = "F8397045-1562-46F2-8FA1-C1BFE9D7A564"
    ''' <summary>
    ''' The floating chart form is a separate COM type from frmChart, with its own full triple.
    ''' </summary>
    Friend Const frmChartFloatingClassID As String = "A7A606A2-28DC-40BA-AC00-241CC80F4F32"
    Friend Const frmChartFloatingInterfaceID As String = "9EFC1ADE-6A8A-4348-83AB-4CF41F1732A4"
    Friend Const frmChartFloatingEventID As String = "27AE386D-404A-42FE-8BB1-8A87BEC7A294"

    Friend Const frmChartOptionsClassID As String = "6ACF7066-8AD8-47AE-BC43-CB2F4117821A"
    Friend Const frmChartOptionsInterfaceID As String = "DCF169E5-AA81-43A3-8F03-ABDE2F173DBF"

    Friend Const frmConfirmConnectionClassID As String = "533E4AF7-9D25-4B19-A8AB-B7BDDD76C75D"
    Friend Const frmConfirmConnectionInterfaceID As String = "1EDA1EDB-4415-4CA0-B151-AB84A02FDF8B"

    Friend Const frmDateBookmarksClassID As String = "D9125CEB-2B68-4F54-8D96-2EA6AE360F8E"
    Friend Const frmDateBookmarksInterfaceID As String = "B02C17F9-FE58-4B52-A6AC-B22981C7304A"

    ''' <summary>
    ''' Hex digits in lower case parse to the same Guid as upper case, so the mixed case in some
    ''' values here does not change their identity.
    ''' </summary>
    Friend Const frmDataPeriodsAddClassID As String = "1C97762F-0A1F-46cb-A630-6C07FB0B994D"
    Friend Const frmDataPeriodsAddInterfaceID As String = "F47277D6-3A92-4328-BC92-1F779BF37B78"

    Friend Const frmEditClockOptionsClassID As String = "0DF10DD9-D3B8-44DE-B581-336C8608E3F2"
    Friend Const frmEditClockOptionsInterfaceID As String = "E13F03F8-9B5E-457D-B617-20CACC227078"

    ''' <summary>
    ''' One of the forms with an event ID, so changing it would break existing event sinks built
    ''' against it.
    ''' </summary>
    Friend Const frmEditMapPropertiesClassID As String = "1CB2C24A-FB40-42fc-B710-3A1C19FBCA25"
    Friend Const frmEditMapPropertiesInterfaceID As String = "3D859738-5775-4a5a-8A9F-E684922B32BA"
    Friend Const frmEditMapPropertiesEventID As String = "1A6561D5-3731-43ba-AF35-F5B13FE6B2E9"

    Friend Const frmEditTransformClassID As String = "288CE4A0-1B40-4AB2-86F1-C802C5C4B2DB"
    Friend Const frmEditTransformInterfaceID As String = "4A9F9333-055A-4094-AABB-0A63E2A7557C"

    ''' <summary>
    ''' Changing either value makes existing COM clients fail to create or cast to this form until
    ''' they are rebuilt or re-registered.
    ''' </summary>
    Friend Const frmGetMyCDKeysClassID As String = "24289E57-BAF8-4DD1-9E9D-715C6A1E352A"
    Friend Const frmGetMyCDKeysInterfaceID As String = "9F3F77B8-ABA2-4191-BBB3-BC9FDE26F031"

    Friend Const frmImportSettingsClassId As String = "35885951-6717-42DB-B123-158EC9E2D4BA"
    Friend Const frmImportSettingsInterfaceId As String = "7A2AB625-F748-42AB-9EEA-33F92972596B"

    Friend Const frmLabModeBeginClassID As String = "7903DB50-F714-4EC5-9A5B-4DCDA1A94255"
    Friend Const frmLabModeBeginInterfaceID As String = "3D6C8735-BB43-4B72-A7C7-82B13F8EF5CE"

    ''' <summary>
    ''' This pair and the other "Id"-suffixed ones are constants of the same kind as the "ID" ones;
    ''' only the spelling differs.
    ''' </summary>
    Friend Const frmMsgBoxDontShowAgainClassId As String = "E488DE92-0333-427F-9B52-DFA07E72B991"
    Friend Const frmMsgBoxDontShowAgainInterfaceId As String = "1221F882-68F4-4E35-87B2-CC4FB6B5D11F"

    Friend Const frmOptionsClassID As String = "6FFB9BD6-144A-4A95-9ADA-AAFBC168679B"
    Friend Const frmOptionsInterfaceID As String = "7CB3BAE3-C0B3-4FBC-8666-2701BE520515"

    Friend Const frmPlottableSettingsClassId As String = "6FFE6940-5B8D-42E1-B8F5-25E048369CCB"
    Friend Const frmPlottableSettingsInterfaceId As String = "69553B2E-BD79-4C11-B397-804D6D3FC939"

    ''' <summary>
    ''' Lower-case hex again, still equal to its upper-case form when parsed.
    ''' </summary>
    Friend Const frmPositionOptionsClassID As String = "1BF23D59-9D94-45f9-9A15-6789FBC2A6DE"
    Friend Const frmPositionOptionsInterfaceID As String = "1B9D617A-2829-478b-A3A3-9997FDFC84A1"
    Friend Const frmPositionOptionsEventID As String = "5DA3DCF8-CBDE-442e-8D97-D69902541932"

    Friend Const frmSelectSymbolLocClassId As String = "5C8691F0-6C27-4286-838B-703A85DB1509"
    Friend Const frmSelectSymbolLocInterfaceId As String = "10B7F72B-01C7-43BA-B6A4-9E9407D6A9D7"

    Friend Const frmServerSettingsClassID As String = "40C2387B-13D4-4773-B006-A4D3F2F2891A"
    Friend Const frmServerSettingsInterfaceID As String = "BF1C93BC-C664-4c61-9318-5883196DB018"
    ''' <summary>
    ''' The event ID completes the triple for the server settings form, which raises events.
    ''' </summary>
    Friend Const frmServerSettingsEventID As String = "81368ECF-386F-463d-9AA5-13FE6162F155"

    Friend Const frmStrategyNewClassID As String = "AA6330F7-B65A-490D-ACE9-88C290FD741B"
    Friend Const frmStrategyNewInterfaceID As String = "6948A81C-AC47-46DA-A5FD-F33387E44E5C"

    Friend Const frmToDoListClassId As String = "8F2DC1D7-E726-4B81-98F3-A25C093D828F"
    Friend Const frmToDoListInterfaceId As String = "534E0142-CBEA-4D98-90FD-56947F330D10"

    Friend Const frmTransformMultiplierClassID As String = "9E1A694E-13F2-4755-9229-959E290CE5AF"
    Friend Const frmTransformMultiplierInterfaceID As String = "1AB1CDB2-D95C-443A-AC83-A80122D1AB75"

    Friend Const frmTimeframesClassID As String = "187F0D03-6102-487A-B729-A494481A2D64"
    Friend Const frmTimeframesInterfaceID As String = "8A882F4F-78A6-45FF-AD67-3305412B0FA8"

    ''' <summary>
    ''' These equal frmUpdateRelease.ClassId and InterfaceId in FrmUpdateRelease.vb; if either copy
    ''' is changed alone, the two no longer agree.
    ''' </summary>
    Friend Const frmUpdateReleaseClassID As String = "4B473C01-A1FF-4A07-8121-CACB53A3C7E3"
    Friend Const frmUpdateReleaseInterfaceID As String = "7F41A9F4-8A8C-40CC-967A-90BCCE27D051"

    '======================================================================
    '   Interface GUIDs for VTCore in VB6  
    '
    '   All interfaces types must have a GUID for COM compatibility in VB6.
    '
    '   To generate new GUIDs, from VS select Tools\CreateGUID
    '   from the menu and click on the New GUID Button and copy and paste
    '   returned GUID into the code.
    '----------------------------------------------------------------------

    ' IVTMDIMain - 58C46562-A7EC-4BC5-902D-70AB6665D6B7
    Friend Const IVTMDIMain_GUID As String = "58C46562-A7EC-4BC5-902D-70AB6665D6B7"

    ' IVTEXE - E41EF965-7A79-4A2F-B59E-E2211351A41A
    Friend Const IVTEXE_GUID As String = "E41EF965-7A79-4A2F-B59E-E2211351A41A"

    ' IVTMDIMainUI - FCCFD4BA-47F5-43DC-8653-01F33D1CFA66 
    Friend Const IVTMDIMainUI_GUID As String = "FCCFD4BA-47F5-43DC-8653-01F33D1CFA66"

    ' IVTLaunch - 9F718BFF-92F0-45BB-8020-C187BD630BAA 
    Friend Const IVTLaunch_GUID As String = "9F718BFF-92F0-45BB-8020-C187BD630BAA"


    'Security 
    Friend Const CSecurityClassId As String = "A3778012-BE5E-425A-A4B6-F53E42FF8999"
    ''' <summary>
    ''' Both this and the event ID below go with the security class ID above it, forming a triple.
    ''' </summary>
    Friend Const CSecurityInterfaceId As String = "CBA2DE91-5D7E-4032-A597-DA907122FC01"
    Friend Const CSecurityEventID As String = "F0FF1CDA-A8F3-46EA-9247-1341A760FC66"

    ''' <summary>
    ''' The descriptor class has only a pair, so it raises no COM events through these IDs.
    ''' </summary>
    Friend Const CSecurityDescriptorClassId As String = "69756F0B-6B93-4112-9143-44C69D9D84BE"
    Friend Const CSecurityDescriptorInterfaceId As String = "85CC1F8F-759E-4FB1-A01C-6B041550D44D"

    ''' <summary>
    ''' As with every pair here, reusing any of these values for another type would make one
    ''' registration overwrite the other.
    ''' </summary>
    Friend Const CDirectoryTreeClassID As String = "48FB807C-788D-44AF-B3A1-DDD1BE92E3A7"
    Friend Const CDirectoryTreeInterfaceID As String = "0C9FAA39-7947-4D64-BDF3-7F4FAB6C51B4"

    'ctlcmbPC 
    Friend Const ctlCmbPC_GUID As String = "258842D9-7F8A-4B0C-8382-923590406C49"

    'ctlPlottableSettings 
    Friend Const ctlPlottableSettings_GUID As String = "37578CB9-9E0D-49D6-9346-71DAC35E63B3"

    Friend Const CPlotTemplateCollectionCoreClassId As String = "50F67410-06A6-4EEE-89D7-FA16BD9AB687"
    Friend Const CPlotTemplateCollectionCoreInterfaceId As String = "57DE3ED4-E3B8-4670-B431-308FA0593C27"


    ''' <summary>
    ''' This triple, not the single value above, is in the class/interface/event form that
    ''' ComClassAttribute takes.
    ''' </summary>
    Friend Const ctlCmbPCClassId As String = "0A526088-A27F-46DD-B988-170CB19DFAE1"
    Friend Const ctlCmbPCInterfaceId As String = "73B7E3A1-947B-431A-948D-F117E9D7EF47"
    Friend Const ctlCmbPCEventID As String = "69A5AF9F-F4AB-4079-8798-012F8FFDBE7E"

    'forex contract property page
    Friend Const frmForexContractClassID As String = "EC3BA7B8-8FC6-4649-ABF3-6CA4BE0B69D6"
    ''' <summary>
    ''' Together with the class ID above and the event ID below, this forms a full triple for the
    ''' property page.
    ''' </summary>
    Friend Const frmForexContractInterfaceID As String = "FEC66E2C-32D1-4367-A2B9-C2F724801880"
    Friend Const frmForexContractEventID As String = "C0490547-105F-4581-A105-C5FB006D5821"
    ''' <summary>
    ''' The "Interfaceid" spelling on the next line is another name of the same kind; VB ignores the
    ''' case difference when resolving it.
    ''' </summary>
    Friend Const frmSymbolListClassId As String = "7CD9E0B7-D7B3-4CA9-9206-C62D1C72C9B9"
    Friend Const frmSymbolListInterfaceid As String = "9D0FDB09-2864-4925-9386-5B570B265F29"

    '\ufups\common\frmAddGroup.frm
    Friend Const frmAddGroupClassID As String = "D48C298B-7EBC-4BC4-8308-499066647658"
    ''' <summary>
    ''' Completes a triple with the class ID above and the event ID below it.
    ''' </summary>
    Friend Const frmAddGroupInterfaceId As String = "9FEFA04B-45B2-40B7-81D1-012F55583B23"
    Friend Const frmAddGroupEventID As String = "E959E70A-EC44-4945-92AA-5BA251F6F831"

    '\ufups\questionnaire\frmAddLeadingIndicator.frm
    Friend Const frmAddLeadingIndicatorClassID As String = "F7DDF8AB-BF01-4F8B-B420-AF39766ABFC9"
    ''' <summary>
    ''' A pair only, so the form has no COM event interface through these constants.
    ''' </summary>
    Friend Const frmAddLeadingIndicatorInterfaceID As String = "95A6032B-3CC1-45EE-8478-93D3A285B23A"

    ' \ufups\Questionnaire\Questionnaire.cls
    Friend Const enuEditChartGUID As String = "9475D349-B701-4D54-97C9-22A810CE9BCF"

    '\ufups\questionnaire\enumQuestionStyle.cls
    Friend Const enumQuestionStyleGUID As String = "7118DFCB-5748-4FEE-ACF3-66C98D8611CC"

    '\ufups\questionnaire\enumQuestionResult.cls
    Friend Const enumQuestionResultGUID As String = "3CA651C9-5CAD-456F-97FB-46B658B1EB80"

    'templates 
    Friend Const enuTemplateCategoryGUID As String = "6597BA16-9ECD-4B2C-836E-213996F4A5E6"
    ''' <summary>
    ''' Enum identifiers are single values rather than pairs, since an enum exposes no class or
    ''' interface of its own.
    ''' </summary>
    Friend Const enuTemplateUpdateGUID As String = "277D6E1A-4F5B-4392-80AD-9D477627B3E3"

    '  for CDataSettings - Generated using Visual Studio tools
    Friend Const CDataSettingsClassID As String = "5C88AC93-CA55-4526-86F4-547C4EE55C48"
    ''' <summary>
    ''' Changing this pair breaks code that created CDataSettings through COM until it is
    ''' re-registered.
    ''' </summary>
    Friend Const CDataSettingsInterfaceId As String = "77066E73-06ED-4C68-BCD4-752B1881E864"

    ' for CMoneyZone - Generated using Visual Studio tools
    Friend Const CMoneyZoneClassID As String = "D2361934-FA7F-49B9-9F77-F82A7219567C"
    ''' <summary>
    ''' The last pair; new types should be added with freshly generated values, never by copying an
    ''' existing one.
    ''' </summary>
    Friend Const CMoneyZoneInterfaceID As String = "47E5CCFA-4E8F-49C3-810A-C0413A3EC795"
End Module
