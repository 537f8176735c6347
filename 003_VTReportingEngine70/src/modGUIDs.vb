''' <summary>
''' Holds string constants in GUID format, named in sets of class, interface and, for some types,
''' event identifiers, plus a standalone ctlCmbPC_GUID. As Friend Const values they are visible only
''' inside this assembly and are compiled into each place that uses them. Each set is tied to its
''' type only by its name prefix. The module has no logic and checks neither the format nor the
''' uniqueness of the values.
''' </summary>
Friend Module modGUIDs

    Friend Const CEquityClassId As String = "1286C5F6-E6C9-430C-936C-BA4DAEC37501"
    Friend Const CEquityInterfaceId As String = "629AFB19-83EE-4E54-91CC-8EDA9B6BC6F0"

    Friend Const CPerformanceDetailClassId As String = "B9733DE8-7276-4E09-BD73-D7869EC6B9B4"
    Friend Const CPerformanceDetailInterfaceId As String = "0502CD74-8F28-4CD0-9644-F07995640930"

    Friend Const CPerformanceSummaryClassId As String = "1A281CAA-1AB9-4790-9528-30D70B838480"
    Friend Const CPerformanceSummaryInterfaceId As String = "C61880C5-61AF-4D2F-9009-CA2D0DE8EA98"

    Friend Const CPortfolioClassId As String = "D32ACCE5-99D9-4AA6-B5F7-D26C668FD1DF"
    Friend Const CPortfolioInterfaceId As String = "5C951B89-FE7D-45C4-A37F-1B4F76EA60FF"

    Friend Const CVotelineClassId As String = "D7E3EA46-B42D-45B5-A562-AB7F801586A9"
    Friend Const CVotelineInterfaceId As String = "740E5486-661B-4260-97E2-930E0A471628"

    Friend Const CReportingEngineLibClassId As String = "B0D25EF0-1834-4ED2-8E27-BC24A13FED9F"
    Friend Const CReportingEngineLibInterfaceId As String = "217A2E03-1468-4425-BADE-ABD5C2FBEA4D"
    Friend Const CReportingEngineLibEventID As String = "05B4CE86-4BF7-47CC-89CE-BCC77152983A"

    Friend Const ctlCmbPC_GUID As String = "0681AB32-C424-437A-85B3-C978F2B42055"

    Friend Const CSecurityClassId As String = "4074C8F2-8149-4987-ACE2-0F3FD515DED1"
    Friend Const CSecurityInterfaceId As String = "65BCC608-5EE2-4B1A-B5F4-53B7EADDE61B"
    Friend Const CSecurityEventID As String = "1E936729-561D-46E4-8EAF-04F1EB492872"

    Friend Const ctlCmbPCClassId As String = "2DA2B414-1609-4CCD-B122-287171A1A506"
    Friend Const ctlCmbPCInterfaceId As String = "DA476DDA-3DDD-4FF3-92D0-7526DE31ACFB"
    Friend Const ctlCmbPCEventID As String = "39FE1FA7-BFC8-49A2-91BD-DC5D3948B95A"

    Friend Const COrdersClassID As String = "41CE2F5E-84E5-4DBB-9DFE-03C91D06D494"
    Friend Const COrdersInterfaceID As String = "20020D03-E0FF-4119-BA90-FA79D2B0B1D4"
    Friend Const COrdersEventID As String = "C672AE3D-48F8-4778-ADE0-F19A180F22EE"

End Module
