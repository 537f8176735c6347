''' <summary>
''' Holds one fixed GUID string constant for use across this assembly.
''' </summary>
Friend Module modGUIDs
    Friend Const ASSEMBLY_GUID = "8D2548DF-4FDE-4707-A515-4D8499C7499C"
End Module
