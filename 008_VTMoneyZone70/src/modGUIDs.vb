' Declares one GUID string constant, visible only inside this assembly.
Option Explicit On
Option Strict On

Friend Module modGUIDs
	
	Friend Const ASSEMBLY_GUID As String = "0ACE187D-2252-4C80-9F8C-4C9611E3158A"
	
End Module
