' Holds fixed GUID strings for the assembly and for the security class, its interface and its
' event interface, as the trailing comments name them.
Option Strict Off
Option Explicit On

Friend Module modGUIDs

    Friend Const ASSEMBLY_GUID As String = "A1CEC50F-AFE7-4976-A258-2A83A270142F"

    Friend Const CSecurityClassID As String = "5E8E0EDB-7C0C-4F5A-ABEE-3F18A189C227"           'Security
    Friend Const CSecurityInterfaceId As String = "6F642265-1EBE-46A1-BDD2-CF83C575F3DD"      'ISecurity
    Friend Const CSecurityEventID As String = "E65B3694-B4A0-4573-9EA3-F03F576C8B1C"          'ISecurityEvents

End Module
