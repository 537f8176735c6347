Module modGUIDs
'these are so globally the same to share instances in a network
Friend Const CUtilityClassId As String = "E19EDEEC-7ADB-42CC-A333-C24D09B2D6CE"
''' <summary>
''' Never change either value; copies built with the old one stop matching.
''' </summary>
Friend Const CUtilityInterfaceId As String = "1FF2E2C2-909C-42FF-ABF4-5ACE46250C85"

End Module
