' Gathers GUID-formatted strings into named sets, one set per class, each holding a class ID, an
' interface ID and usually an event ID. Because they are constants, the rest of the assembly can
' use them wherever a compile-time value is required, such as in attribute arguments. No code here
' builds, parses or checks the values: each one is fixed text that must stay unique.
Option Explicit On
Option Strict On

''' <summary>
''' Members of a Module are shared and need no qualifier. Friend keeps every constant visible only
''' inside this assembly.
''' </summary>
Public Module modGUIDs

    '========================================================================================
    ' VB GUIDS: No need to generate a GUID if you are only going to use it in VB.
    '   Open Tools=>Create GUID, and create the GUID you need for your VB Class.
    '   Put the GUID here, named like so: C (for class) + the ClassName
    '

    ''    ISV: Use objects of the CNSDataLib ActiveX Dll
    '       to gain access to all NSData objects.
    Friend Const CNSDataLibClassId As String = "B3B0D0E5-CF15-475D-9395-163DDDA568E6"
    ''' <summary>
    ''' This pair, like the CLSNSData and CIni pairs, has no event ID, while every other set in the
    ''' module has three constants.
    ''' </summary>
    Friend Const CNSDataLibInterfaceId As String = "2387474A-2CD3-4E4E-8235-135E152B13AC"

    ''   Public Classes
    Friend Const CLSNSDataClassId As String = "4D659DDF-4534-4502-849B-02E18AE6FF0F"
    ''' <summary>
    ''' Each value must appear only once in the module, because two entries with the same GUID would
    ''' identify the same thing.
    ''' </summary>
    Friend Const CLSNSDataInterfaceId As String = "8F256F5A-678F-4FDF-A2A7-E2756B788013"

    ''   CBatchDownload Class
    Friend Const CBatchDownloadClassID As String = "7F0CC1D7-EF88-44E2-B6B8-2FFA9B6CC800"
    ''' <summary>
    ''' Visual Basic names are not case-sensitive, so the ClassID suffix here and ClassId elsewhere
    ''' are the same word. A new constant that differs from an existing one only by case would be a
    ''' duplicate declaration.
    ''' </summary>
    Friend Const CBatchDownloadInterfaceID As String = "AE9D527C-F299-4246-ADAC-73B558294E12"
    Friend Const CBatchDownloadEventID As String = "283B3917-58D5-4EF6-A2E3-D21A43ECFD09"

    ''   CIni Class
    Friend Const CIniClassId As String = "4F66F791-9A8B-4239-91BD-22DCC4A55D9B"
    ''' <summary>
    ''' Second of the three two-constant sets. A matching event ID would follow the naming of the
    ''' three-constant sets.
    ''' </summary>
    Friend Const CIniInterfaceId As String = "CBE00751-1296-4C88-99BB-2FAD0742A0B5"

    ''   CEODNS Class
    Friend Const CEODNSDataClassId As String = "894518ED-48A7-4E33-B5D9-7F2B033BFD53"
    ''' <summary>
    ''' The heading above says CEODNS, but the constants in this set are named CEODNSData, and
    ''' references must use those names.
    ''' </summary>
    Friend Const CEODNSDataInterfaceId As String = "51679C24-3818-4A84-BD9B-5E951183A3A4"
    ''' <summary>
    ''' This set's event constant ends in EventsId rather than EventID, so references must use this
    ''' spelling.
    ''' </summary>
    Friend Const CEODNSDataEventsId As String = "A6D22B0E-0D5A-4406-98A0-B5BFE9AC5DDC"

    ''   CtlOmniScans Class
    Friend Const ctlOmniScansClassId As String = "28CA32BA-48A1-4D4E-A3AB-27CA1C83B105"
    ''' <summary>
    ''' ctlOmniScans and COmniScans below are separate sets with different values, told apart only
    ''' by their prefix.
    ''' </summary>
    Friend Const ctlOmniScansInterfaceId As String = "4678578A-3E5F-49D9-861D-399598E537E7"
    Friend Const ctlOmniScansEventID As String = "193D042B-50E2-4F46-B3D8-5E40FA4F5C1C"

    ''   COmniScans Class
    Friend Const COmniScansClassId As String = "E8B6DC95-65C5-4665-ADE6-E6293F928F62"
    Friend Const COmniScansInterfaceId As String = "CA442C2B-C7F7-4499-9141-B91EF9321C37"
    Friend Const COmniScansEventID As String = "E89A4A80-12C2-4D15-B0A4-0A95D2DD4A1D"

    ''   frmImportScans Class
    Friend Const frmImportScansClassId As String = "DFE64235-965D-4115-BE71-5860C99A2E85"
    Friend Const frmImportScansInterfaceId As String = "45601A06-3294-4213-A7E1-A291381C8559"
    ''' <summary>
    ''' frmImportScans follows the same three-constant pattern as the sets before it.
    ''' </summary>
    Friend Const frmImportScansEventId As String = "562D53A8-58B0-4B9B-8EDB-2F7122023295"

#Region "Custom Symbol Folder Classes"
    ''   COS_SymbolListMgr Class
    Friend Const COS_SymbolListMgrClassId As String = "07E881B9-23C4-4B09-9FE1-6875DA878892"
    ''' <summary>
    ''' The #Region around this group only folds code in the editor. The constants inside it behave
    ''' the same as those outside.
    ''' </summary>
    Friend Const COS_SymbolListMgrInterfaceId As String = "65F2EB53-B3BA-41FE-B8B5-30C599EA04AF"
    Friend Const COS_SymbolListMgrEventID As String = "D9128D94-DB96-4042-8282-247527984FFD"

    ''   COS_SymbolList Class
    Friend Const COS_SymbolListClassId As String = "1C9BB73C-1ECA-4EF7-9DCF-C7D9BCD6A69E"
    Friend Const COS_SymbolListInterfaceId As String = "FABD4EFE-4833-4312-B7AE-AC1A1A275839"
    Friend Const COS_SymbolListEventID As String = "5499B1F4-B18F-475F-8400-722C6A2EF160"

    ''   COS_SymbolListFolder Class
    Friend Const COS_SymbolListFolderClassId As String = "E0F05DDC-6C26-4586-9042-62B25F0A8609"
    Friend Const COS_SymbolListFolderInterfaceId As String = "3B91B686-530C-4DD0-B7E4-FA5E165451E6"
    Friend Const COS_SymbolListFolderEventID As String = "91564448-A2A5-47C8-8608-F2041129F9ED"

    ''   COS_SymbolListFolderColl Class
    Friend Const COS_SymbolListFolderCollClassId As String = "02584A3F-B7FC-4D68-BE13-E9FCF1B8DD54"
    Friend Const COS_SymbolListFolderCollInterfaceId As String = "A296BE55-AF3F-4650-A47E-3DB40E48399D"
    Friend Const COS_SymbolListFolderCollEventID As String = "FA01C4BA-0FDE-4CEA-8886-35432ADF6A44"

    ''   COS_SymbolListColl Class
    Friend Const COS_SymbolListCollClassId As String = "93F845F1-2661-4001-87E9-452F37BA361F"
    Friend Const COS_SymbolListCollInterfaceId As String = "D91C3A07-4E2D-47A4-BE67-D4336EFE3AD0"
    ''' <summary>
    ''' Each COS_ collection set sits beside the set for its item class, and both have their own
    ''' values.
    ''' </summary>
    Friend Const COS_SymbolListCollEventID As String = "A58BAD31-BE7C-4247-865D-AAE114BDC1A1"

    ''   COS_CriteriaRule Class
    Friend Const COS_CriteriaRuleClassId As String = "9C43A94C-D8FB-40F9-ABB0-8833D7F25E00"
    Friend Const COS_CriteriaRuleInterfaceId As String = "65F8C714-B145-4C53-90F5-3F8593C5AE5A"
    Friend Const COS_CriteriaRuleEventID As String = "FEC50B65-64E3-4352-A06E-B8636BD94196"

    ' COS_CriteriaRuleColl
    Friend Const COS_CriteriaRuleCollClassId As String = "E51AC3B9-54EA-4911-967E-7E6B55698CFA"
    Friend Const COS_CriteriaRuleCollInterfaceId As String = "9A97A26D-511A-4E28-95D3-D96A26587867"
    ''' <summary>
    ''' Last set in this region. It follows the three-constant pattern, with a heading comment that
    ''' omits the word Class.
    ''' </summary>
    Friend Const COS_CriteriaRuleCollEventID As String = "28847055-780B-4201-A8B8-C969E284BC35"
#End Region

#Region "Custom Group classes"
    ' CCustomGroup
    Friend Const CCustomGroupClassId As String = "2887F6BA-75F2-4099-97A0-F9ECD8C37EDB"
    Friend Const CCustomGroupInterfaceId As String = "BDE2C8CB-D6B0-4D87-8813-A9074A301ED8"
    ''' <summary>
    ''' The three custom group sets repeat the class, interface and event pattern in their own
    ''' region.
    ''' </summary>
    Friend Const CCustomGroupEventID As String = "1E500B2D-4475-4EBF-99D3-5793C1B60215"

    ' CCustomGroupManager
    Friend Const CCustomGroupManagerClassId As String = "5FB9E104-C714-4D1D-8AF0-90E959FEDFCB"
    Friend Const CCustomGroupManagerInterfaceId As String = "B11AD2CA-C223-4A2A-9F98-85C39D319EA7"
    Friend Const CCustomGroupManagerEventID As String = "49052230-6081-42B8-93B8-9A3429615537"

    ' CCustomGroupCollection
    Friend Const CCustomGroupCollectionClassId As String = "DB46361B-602E-498C-A42A-D823DD008E35"
    Friend Const CCustomGroupCollectionInterfaceId As String = "F20E4A2F-D38A-4652-908A-41EB65880AC1"
    Friend Const CCustomGroupCollectionEventID As String = "83E024C9-5C47-4246-B89A-10FC2C4A1C7D"
#End Region

    ' CNSSymbol
    Friend Const CNSSymbolClassId As String = "B2D754B2-5A7A-4E08-B0E8-EBA78AECFF4B"
    Friend Const CNSSymbolInterfaceId As String = "35EB5360-B4D4-4202-88F7-5D22431C3EB8"
    ''' <summary>
    ''' CNSSymbol and the sets after it sit outside any region.
    ''' </summary>
    Friend Const CNSSymbolEventID As String = "215561FD-BC5A-4A78-ABD3-3C73C2C5CC10"

    ''' <summary>
    ''' The CSecurity and CSubscription sets have no heading comment but follow the same
    ''' three-constant pattern.
    ''' </summary>
    Friend Const CSecurityClassId As String = "DA7D0658-570B-4FBC-B93B-B70C98CD67F4"
    Friend Const CSecurityInterfaceId As String = "99539827-AA69-44FB-AFA8-A6DFED1039C9"
    Friend Const CSecurityEventID As String = "9E94DCD4-BF1F-41CA-A87D-FF09411CAD03"

    Friend Const CSubscriptionClassId As String = "26499CB2-5772-4504-8775-68D9C076CC34"
    Friend Const CSubscriptionInterfaceId As String = "372AF5DA-EEF9-4F27-814B-A9B86D75A2A3"
    Friend Const CSubscriptionEventID As String = "E401702C-ED46-40EE-98FB-F5AA158A02FB"

    ''   CSubscriptionCollection Class
    Friend Const CSubscriptionCollectionClassId As String = "AC080FF7-4CD0-48D0-92DA-87CC4B460D99"
    Friend Const CSubscriptionCollectionInterfaceId As String = "BB56F421-1C67-4708-B32D-A76323FDE63F"
    ''' <summary>
    ''' Final set. New sets added after it should keep the class, interface and event suffixes so
    ''' references stay uniform.
    ''' </summary>
    Friend Const CSubscriptionCollectionEventID As String = "BB910597-097F-4956-94EB-CF453B781245"
End Module
