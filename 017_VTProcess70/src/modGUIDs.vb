' Holds the fixed identifiers that the project's COM-visible types are registered under, plus the
' path of its signing key. Most types get a pair of values, one for the class and one for its
' interface, written as strings without braces, the form that System.Guid and Guid attributes
' accept. Because they are Const, they can be used as attribute arguments.
Option Strict On
Option Explicit On

Friend Module modGUIDs
    ''' <summary>
    ''' An absolute drive path to a .snk strong-name key file, so anything that reads it needs that
    ''' drive and folder to exist on the build machine.
    ''' </summary>
    Friend Const PROJECT_ASSEMBLY_KEY As String = "V:\VB60\Dlls\OTProcess.snk"

    ''' <summary>
    ''' Stands alone, with no interface partner, unlike the pairs below.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "33424CAE-3941-4B9D-BCF8-68418CDFADC7"

    ''' <summary>
    ''' Registered COM clients locate a class and its interface by these values, so changing either
    ''' one breaks clients built against the old values.
    ''' </summary>
    Friend Const CAnalyzeClassID As String = "2EDB0078-9767-4C0F-B73D-36F369C652F3"
    Friend Const CAnalyzeInterfaceID As String = "5730B8E4-EF05-4133-A480-43E10C3F988A"

    Friend Const CAnalyzeServerClassID As String = "7B767C6B-B599-492D-9616-093893A85209"
    Friend Const CAnalyzeServerInterfaceID As String = "9B6576D1-BE13-42C8-BD44-8D62D7C859F4"

    Friend Const CCOTCommodityDataClassId As String = "3A2827F5-0B16-46CB-9B45-F707542FAAD4"
    Friend Const CCOTCommodityDataInterfaceId As String = "0669A913-038A-47E9-9F9C-B51987DAA01E"

    Friend Const CCOTDataClassId As String = "AB87C316-3C0C-4E6B-965F-8816C47F4D4E"
    Friend Const CCOTDataInterfaceId As String = "3A46F252-9C0A-49FC-925B-1D6B02A2956E"

    Friend Const CDataServerClassID As String = "F2CAB2E1-AAA7-4DD0-A7A1-761771708E8C"
    Friend Const CDataServerInterfaceID As String = "293035CA-CB50-4B5A-8B59-A6B15E99630F"

    Friend Const CDPMgrClassID As String = "B768A92F-4EB0-4AB0-8A38-3520BDA110D1"
    Friend Const CDPMgrInterfaceID As String = "E2701C03-3ADB-4DAC-86C4-37D71735E492"

    Friend Const CGeometryClassID As String = "17F933BB-B952-464D-A77F-0BA02139B478"
    Friend Const CGeometryInterfaceID As String = "CC76AD53-BAF6-4407-939C-7C92A195E59B"

    Friend Const CGeometryServerClassID As String = "17AE1ECA-A7A7-40FF-A11A-E03AB7E379FF"
    Friend Const CGeometryServerInterfaceID As String = "CD260C2B-1BD5-43F9-B376-BA43A528F753"

    Friend Const CGlobalsClassId As String = "ABCA8536-AB83-4CA0-A7BD-9A3EC6088DAB"
    Friend Const CGlobalsInterfaceId As String = "FE715EC4-D8FD-488D-BC83-F5D0B09F2600"


    Friend Const CGraphicalObjectsClassId As String = "2621D9DF-67A7-455D-8161-4232FC2D384C"
    Friend Const CGraphicalObjectsInterfaceId As String = "A0FD9332-F458-4400-8B6B-3EC4C2C62ECE"

    Friend Const CPersistenceGOClassId As String = "BAA5C5BD-496F-426A-8D16-6584F0E4A345"
    Friend Const CPersistenceGOInterfaceId As String = "ECAA4979-BFFC-4206-8FF4-1658CB2F874E"


    ''' <summary>
    ''' The class ID and interface ID of a pair identify different things to COM, so the two values
    ''' must not be swapped or reused across pairs.
    ''' </summary>
    Friend Const CProcessGlobalsClassID As String = "1099E4B6-91E2-4B80-AAC6-F08EFD4B497D"
    Friend Const CProcessGlobalsInterfaceID As String = "9A02F12F-78A5-444A-A5B2-5C8F5EEBAC15"

    Friend Const CProcessLibClassID As String = "CBEDE572-E007-4AE3-BF7D-7A8675764B59"
    Friend Const CProcessLibInterfaceID As String = "9B802DCE-A64E-4E10-AE50-A1BE403BDF78"

    Friend Const CProfileClassID As String = "03433AFF-CFD6-4FDE-B94C-2D36731A3BC4"
    Friend Const CProfileInterfaceID As String = "81051995-41D4-42B4-BC64-181EFB3E2A9A"


    Friend Const CRTDataClassID As String = "D8666B2C-37CE-4B83-AE23-34947B269EDA"
    Friend Const CRTDataInterfaceID As String = "201406E3-580B-4AD1-93FA-4D5FD0E5CD6C"


    ''' <summary>
    ''' Seasonality and SeasonalityData are separate types, each with its own pair, so their values
    ''' must not be crossed when this list is edited.
    ''' </summary>
    Friend Const CSeasonalityClassId As String = "43787567-F61E-422D-8D6D-6DDD6596D3AB"
    Friend Const CSeasonalityInterfaceId As String = "09C5E097-B43D-4B91-85A3-2D2988D97B05"

    Friend Const CSeasonalityDataClassId As String = "DC3C5091-4BE4-4A02-AA1F-78AE3C3E330B"
    Friend Const CSeasonalityDataInterfaceId As String = "C2ECD316-8F5D-47A6-A301-9F7DC9B45197"

    Friend Const CSecurityClassId As String = "0248FC77-E0A8-41B0-8960-DA27EC39D2FA"
    Friend Const CSecurityInterfaceId As String = "D77E7142-97E8-4C70-8617-7C4AA15EA38B"

    'these were orphaned from CSecurity in Function.dll
    'NOTE: NOT PUBLIC INTERFACES, events only GUID
    Friend Const CSecurityEventID As String = "064600DF-DE48-49A6-ACE2-E6743B13601E"

    Friend Const CSymbolClassID As String = "0B72601E-F710-412A-BD7D-F185187CBEF4"
    Friend Const CSymbolInterfaceID As String = "EA1B0038-50EC-4940-A36A-F815E4555A3B"

    Friend Const CSymbolMgrClassID As String = "8E1E9687-CE85-462D-BA69-B6AFDB4B8924"
    Friend Const CSymbolMgrInterfaceID As String = "DE331E0C-DDCA-4712-93BE-B3E142443C2B"

    Friend Const CTransformClassID As String = "CB0469B6-6376-4F3F-A19A-F773A569CEDE"
    Friend Const CTransformInterfaceID As String = "51CD0355-A4E5-4A03-B0D8-F055F9102FF0"

    'Group
    Friend Const IGroup_GUID As String = "13570F13-C96E-40AA-B4F3-7585FB31CAC0"

End Module
