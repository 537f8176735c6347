' Holds fixed identifier strings in hyphenated GUID form as Friend constants visible only inside
' this assembly: one for the assembly and a ClassId and InterfaceId pair per pattern name.
Option Strict Off
Option Explicit On
Module modGUIDs

''' <summary>
''' Const values are fixed at compile time, so none of these identifiers can change while the
''' program runs.
''' </summary>
Friend Const ASSEMBLY_GUID As String = "49726365-8870-40B1-8293-ACE107A85DB7"
Friend Const CPatternsLibClassId As String = "B18B0BAE-74C6-41BE-A57C-70C41AB77C7D"
Friend Const CPatternsLibInterfaceId As String = "4D9B7F97-B345-4B65-8A0D-DB6279FE5243"
Friend Const CPatternFibonacci3ClassId As String = ""
Friend Const CPatternFibonacci3InterfaceId As String = ""
''' <summary>
''' From here to the end of the module, each pattern's ClassId and InterfaceId hold two different
''' values.
''' </summary>
Friend Const CPatternGap3ClassId As String = "9C98D614-D4BC-4BC0-8A6E-511A95A88574"
Friend Const CPatternGap3InterfaceId As String = "A5606DF8-EDF7-4AEA-BC2B-A83BBF8A23FF"
Friend Const CPatternSaucer3ClassId As String = "E7BC8A35-15C5-4B2B-8A6D-0FAB71D54E14"
Friend Const CPatternSaucer3InterfaceId As String = "FF70C35B-94E8-4C12-9BC6-DFC97C2977F6"
Friend Const CPatternVolume3ClassId As String = "057E9ADF-DD7E-47CE-A5DE-F03CB90B30BB"
Friend Const CPatternVolume3InterfaceId As String = "DD547D8D-B201-4E64-B2B6-E225DC1CEC59"
Friend Const CPatternTrendlines3ClassId As String = "0E9A6444-96AC-4CAA-8F2C-CECBC17D60EE"
Friend Const CPatternTrendlines3InterfaceId As String = "28906886-DBBF-448C-B332-96FB94225D4B"
Friend Const CPatternConsolidations3ClassId As String = "742F7DFA-A4E4-46C7-94BD-66752F43FE18"
Friend Const CPatternConsolidations3InterfaceId As String = "F2A2A44A-C6D1-4385-8968-779A59FD6A1B"
Friend Const CPatternSupportResistance3ClassId As String = "1BBE9B22-AF40-4CD1-9854-99070DC3BA3E"
Friend Const CPatternSupportResistance3InterfaceId As String = "B4BD66ED-7D78-4214-AC5D-16BDA42626B1"

End Module
