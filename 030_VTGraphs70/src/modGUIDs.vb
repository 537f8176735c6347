' Declares one assembly-wide GUID string and, for each drawing or system-plot type named here, a
' pair of GUID strings: one suffixed ClassId and one InterfaceId. Every value is a compile-time
' String constant in the 8-4-4-4-12 hexadecimal form without braces, so it can be used anywhere a
' constant expression is required, including attribute arguments. Friend limits their visibility
' to this assembly. The module holds no state and runs no code, so the order of declarations has
' no effect.
Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' Adding a type means adding two constants with newly generated GUIDs. Copying an existing value
''' would break the rule that every value in this module is distinct.
''' </summary>
Module modGUIDs

    ''' <summary>
    ''' This is the one value here without a matching interface constant. It follows the same
    ''' brace-free format as the pairs below.
    ''' </summary>
    Friend Const ASSEMBLY_GUID As String = "C8564271-83A6-483F-889E-18964615362D"

    ''' <summary>
    ''' In each pair the class identifier comes first and the interface identifier second. The two
    ''' values in a pair are always different from each other.
    ''' </summary>
    Friend Const CDrawAlertClassId As String = "13531C88-D50B-4C71-B795-EA3917A25CED"
    Friend Const CDrawAlertInterfaceId As String = "43E44C02-D906-42CE-97D5-ED31246A2DDF"

    Friend Const CDrawEightsClassId As String = "575368AC-0EE7-4E55-ADC7-EDFF3C29D2E5"
    Friend Const CDrawEightsInterfaceId As String = "09BF9690-7FDE-4469-B2D6-67C30ECDB98B"

    Friend Const CDrawEquityCurveClassId As String = "B2475A3E-2B30-4F48-B922-C7AFE8E9457F"
    Friend Const CDrawEquityCurveInterfaceId As String = "D54BAD7C-B436-4DC8-8D68-EE8E647D4C7D"

    Friend Const CDrawFulcrumClassId As String = "4233C266-E746-4F79-86F3-5D675BA3F0AC"
    Friend Const CDrawFulcrumInterfaceId As String = "80181DC9-E878-47C2-8F5A-3FE76C31DE5E"

    Friend Const CDrawRewardRiskClassId As String = "798441EE-4E83-4ABA-A292-3ECB7ED98745"
    Friend Const CDrawRewardRiskInterfaceId As String = "4EB2EADD-B98C-4165-8952-717B85F7FA0D"

    Friend Const CDrawSignalClassId As String = "3EEF8493-A84B-498E-902D-AA558590C9DF"
    Friend Const CDrawSignalInterfaceId As String = "0E645987-3713-4C56-8CAE-2E4F04BD77ED"

    Friend Const CDrawTrendlineClassId As String = "79B1F896-4B0A-4D14-A1A5-487797ECC4C2"
    Friend Const CDrawTrendlineInterfaceId As String = "DCB2547F-3029-426C-ADEA-A011A4E6CFAC"

    Friend Const COTGraphsLibClassId As String = "AABCEFFF-8309-4243-8C4D-7E1A2EBDAFAE"
    Friend Const COTGraphsLibInterfaceId As String = "D10C07D0-F1B0-4789-98A7-C1E8848B719E"

    Friend Const CSystemPlotClassId As String = "24DD7485-E7CA-494E-8CCE-69B196C757BD"
    Friend Const CSystemPlotInterfaceId As String = "8647BD2C-C2C5-49F5-94F9-9080E9FFAA5C"

    Friend Const CSystemPlotObjClassId As String = "31881DA4-4439-4881-B7CE-970AF1841B67"
    Friend Const CSystemPlotObjInterfaceId As String = "AF7B939A-C6B1-4C45-BAED-2EEE222D93DF"

    ''' <summary>
    ''' From this pair on, some values mix lowercase hex digits with uppercase ones. GUID parsing
    ''' ignores case, but comparing these as plain strings would not match an uppercase spelling of
    ''' the same GUID.
    ''' </summary>
    Friend Const CDrawOutsideRangeClassID As String = "849F51DF-B346-4eb8-A490-1F23603117DD"
    Friend Const CDrawOutsideRangeInterfaceID As String = "128D553A-E7C3-4445-836A-EED5D6850087"

    Friend Const CDrawTargetClassID As String = "B7A6D29D-4584-48a7-BD77-9E1283E86F11"
    Friend Const CDrawTargetInterfaceID As String = "290D8D57-ACF8-4f6c-AC1A-CB321CFE215F"

    Friend Const CDrawRectangleClassID As String = "9C92A54C-FC67-45ab-B9AE-1751E6D7E479"
    Friend Const CDrawRectangleInterfaceID As String = "5A5212C3-24B8-4ec0-AD9D-2A00F10B4919"

    Friend Const CDrawArrowClassId As String = "F431B8F4-CBF7-4505-B532-A9ECF71C2C39"
    Friend Const CDrawArrowInterfaceId As String = "89780B8C-B0EE-4197-B15E-F73A49F6547B"

    Friend Const CDrawCycleLinesClassID As String = "24ED968C-C39B-415a-9A23-7097B165A87F"
    Friend Const CDrawCycleLinesInterfaceId As String = "CC80D249-395D-4e42-B17C-1FF67C4842B4"

    Friend Const CDrawEllipseClassID As String = "E11E3C17-F8E4-4482-9098-3F0397982C03"
    Friend Const CDrawEllipseInterfaceID As String = "E7128BB0-496A-413f-AEB6-57C4B16D311A"

    Friend Const CDrawFibonacciArcClassID As String = "6B709234-5A3B-42fe-960E-F1FA92903D27"
    Friend Const CDrawFibonacciArcInterfaceID As String = "F1A7B82D-252D-4686-B405-8FD53202AFE4"

    ''' <summary>
    ''' Visual Basic identifiers ignore case, so this constant can be referenced as
    ''' CDrawFibonacciExtClassID. It also means a new name must differ from the existing ones by
    ''' more than letter case.
    ''' </summary>
    Friend Const CDrawFibonacciExtClassiD As String = "AA9F9F80-A8A2-4845-89B7-4D932EEA1E0A"
    Friend Const CDrawFibonacciExtInterfaceID As String = "EE9BC0E7-F18C-4874-BFE2-D2A8CA1307EC"

    Friend Const CDrawGannFanClassId As String = "D1A81753-FC3E-470f-9680-46E86FE54254"
    Friend Const CDrawGannFanInterfaceId As String = "6D9DCC8A-5C98-4291-882E-AE3796A3A63E"

    Friend Const CDrawParallelLinesClassID As String = "4DFB3063-77E4-4b09-A5CF-63BB91915E00"
    Friend Const CDrawParallelLinesInterfaceID As String = "6568342A-CA55-4185-A8C6-2E6C7C34E38C"

    Friend Const CDrawPitchforkClassId As String = "BB9B6DB0-C637-4fed-8D50-85856EA1A7F6"
    Friend Const CDrawPitchforkInterfaceId As String = "D0E019F5-76ED-4ee8-85E1-96AF7888B397"

    Friend Const CDrawRegressChannelClassID As String = "3062A6F7-D68E-442a-9A3F-C2EF4D4A87DF"
    Friend Const CDrawRegressChannelInterfaceID As String = "CA0B9BE0-86E9-4f01-B391-45B7124C03CE"

    Friend Const CDrawStrategyFinderCurveClassId As String = "702DB08F-FE9B-4108-9DAE-188770864430"
    Friend Const CDrawStrategyFinderCurveInterfaceId As String = "C0C65C8A-89A5-4e2b-9A46-C6013FCC613B"

    Friend Const CDrawTironeLevelsClassID As String = "39934C97-F3EC-4cdc-9D45-4B87E19468AC"
    Friend Const CDrawTironeLevelsInterfaceID As String = "93B89206-2050-4e0f-A0FF-29D72B66CE13"

    ''' <summary>
    ''' Entries past the earlier alphabetical run are not sorted. A new pair can go anywhere in the
    ''' module without changing any value.
    ''' </summary>
    Friend Const CDrawVLineClassID As String = "B8F137AC-E16F-4be8-B834-912C1DFCEF5B"
    Friend Const CDrawVLineInterfaceID As String = "BC41D1EB-D180-47e2-8AF6-09699A2CD877"

End Module
