''' <summary>
''' Holds the assembly's fixed GUID string as a project-internal constant.
''' </summary>
Friend Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "7E27E7B4-DF8C-4E91-B097-F441BC32569D"

End Module
