''' <summary>
''' Holds string constants in the hyphenated GUID layout, without braces. Most names are paired as a
''' ClassId and an InterfaceId for one class name. The last group adds a third constant,
''' CSecurityEventID. Friend scope keeps the values visible only inside this assembly. Nothing in
''' this module reads them. Each value is a literal, so a class keeps the same identifier text on
''' every build until the constant is edited.
''' </summary>
Module modGUIDs

    'Class GUIDs
    Friend Const CNSIndicatorMainClassId As String = "1F20799C-25F4-4C90-8691-4042B5447D56"
    Friend Const CNSIndicatorMainInterfaceId As String = "FC72276F-5A4B-4353-8AF7-C8C1A707ADC4"
    Friend Const CIndicatorLibClassId As String = "97C42ED9-F204-4AC6-BEA8-2233D6C354EF"
    Friend Const CIndicatorLibInterfaceId As String = "70D04EB1-57A0-40A1-B597-95E8B7DE688A"
    Friend Const CCalc_DPCOTDataClassId As String = "5F4832AE-86CF-4FC3-B4FE-B360229C62CB"
    Friend Const CCalc_DPCOTDataInterfaceId As String = "7A24FF89-B9FA-4FA5-9389-7523AC7D46F1"
    Friend Const CCalc_DPMedianClassId As String = "C05BDC00-C795-4017-B987-AC345A08096E"
    Friend Const CCalc_DPMedianInterfaceId As String = "2D71C01B-24C2-4CF7-A760-D3ABAFDE0F3C"
    Friend Const CCalc_DPSWLevelsClassId As String = "F76200AC-200D-4A9E-AF2A-37049D0C5CC4"
    Friend Const CCalc_DPSWLevelsInterfaceId As String = "5F684CF5-046E-46BD-96CF-813ED247BBF8"
    Friend Const CCalc_DPTrendLinesClassId As String = "0AC6C995-FBA8-467C-BA6D-EC68F8FAA300"
    Friend Const CCalc_DPTrendLinesInterfaceId As String = "4EF61FB4-4E72-48F2-ACC1-C1347EFE71F1"
    Friend Const CCalc_DPVolatilityClassId As String = "8768C44B-ED69-4DFF-B78E-53AA897E5F3C"
    Friend Const CCalc_DPVolatilityInterfaceId As String = "A3037EC0-851D-4766-9054-A7FBCF7A07C2"
    Friend Const CCalc_DPZigZagsClassId As String = "BA7D36DA-427D-4ADD-94BF-7F8A239D1B9E"
    Friend Const CCalc_DPZigZagsInterfaceId As String = "41605D7E-C723-484E-A7F4-9312BEFF1DBC"
    Friend Const CCalc_EquityCurveClassId As String = "4779DD2B-285C-4946-8209-2EF460364D7D"
    Friend Const CCalc_EquityCurveInterfaceId As String = "96E40727-3EBA-438E-80DC-DDD7519CB929"
    Friend Const CCalc_OptionPLCurvesClassId As String = "88ABA657-FADD-485c-B8DA-702B6A48B078"
    Friend Const CCalc_OptionPLCurvesInterfaceId As String = "965F811C-CCD5-4330-B22C-F2CECCCCCB91"
    Friend Const CCalc_SeasonalityModuleClassId As String = "21FE9F6F-B2B9-44AB-8178-1B45DA01357C"
    Friend Const CCalc_SeasonalityModuleInterfaceId As String = "459329FA-382D-4292-A258-16DAC6E74014"
    Friend Const CCalc_SimpleMovAvgClassId As String = "E53A4BB9-F837-416F-B77A-42A9705F8740"
    Friend Const CCalc_SimpleMovAvgInterfaceId As String = "E3C2F1D5-FCC8-4193-B5F9-F0CF57B32511"
    Friend Const CCalc_PointAndFigureClassId As String = "BB5F4E83-9571-43FC-95F3-2CF32AE4D74C"
    Friend Const CCalc_PointAndFigureInterfaceId As String = "9A97C5B4-3451-462C-A89E-797BD0B43935"
    Friend Const CCalc_WildersPivotsClassId As String = "44CB5170-4EB2-4167-86E4-CF2004631CA9"
    Friend Const CCalc_WildersPivotsInterfaceId As String = "5E37EAA7-2915-48B9-B405-FCA699150CEA"
    Friend Const CCalc_DynamicTargetClassId As String = "39975C05-2DEE-46C2-B665-FF27FFB0EAF9"
    Friend Const CCalc_DynamicTargetInterfaceId As String = "4896E707-6ABD-423C-9463-4AA1FAB11EF7"

    Friend Const CSecurityClassId As String = "AB7D1000-EDE2-4275-BDE6-E6F1698DEDBD"
    Friend Const CSecurityInterfaceId As String = "52B84EAB-B5BF-4C02-8810-06145A630CDD"
    Friend Const CSecurityEventID As String = "073A809B-1277-4B35-A446-E7EA6CD6AD18"

End Module
