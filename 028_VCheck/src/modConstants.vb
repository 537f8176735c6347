' Shared constants for product names, relative file paths, INI section names and a registry key,
' plus a line-style enum.
Option Strict Off
Option Explicit On
Module modConstants
	Public Const PRODUCT As String = "Visual Trader"
	Public Const PRODUCT_NAME_FULL_SHORT As String = "VCheck"

	''' <summary>
	''' The relative paths have no leading drive or backslash, so they can be joined to a base
	''' folder.
	''' </summary>
	Public Const CLEAN_INI As String = "Database\vtcln.ini"
	Public Const CLEAN_LOG As String = "vtclnlog.txt"

	Public Const SECT_GENERAL As String = "GENERAL"


	Public Const ERROR_LOG As String = "Logs\VCheck.log"
	Public Const LIMITLOGSIZE As Integer = 30000

	''' <summary>
	''' The fixed GUID gives the enum a stable COM identity.
	''' </summary>
	<System.Runtime.InteropServices.Guid("7425C4BE-999A-45E8-80E6-AF2C7815F457")> _
	Public Enum enuLineStyle
		''' <summary>
		''' Members take implicit values 0 to 4 in declared order, so reordering them changes their
		''' numbers.
		''' </summary>
		enuLineStyleSolid
		enuLineStyleDash
		enuLineStyleDot
		enuLineStyleDashDot
		enuLineStyleDashDotDot
	End Enum

	''' <summary>
	''' The trailing backslash lets an executable name be appended directly to form its App Paths
	''' subkey.
	''' </summary>
	Public Const REG_APP_PATH As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\"

	Public Const INI_SECT_PROD As String = "VTDIR"
	Public Const INI_SECT_PRODDLLS As String = "VTDIRDlls"
	Public Const INI_SECT_PLUGINS As String = "PLUGINS"
	Public Const INI_SECT_SYS As String = "WINSYSDIR"
	Public Const INI_SECT_ADO As String = "MSADO"
	Public Const INI_SECT_DAO As String = "MSDAO"
	Public Const INI_SECT_WIN As String = "WINDIR"
	Public Const INI_SECT_TEMP As String = "TEMPDIR"
	Public Const INI_SECT_ROOT As String = "ROOTDIR"
	Public Const INI_SECT_SYSADO As String = "SYSADO"
	Public Const INI_SECT_REG As String = "REG"
	Public Const INI_SECT_REGVER As String = "REGVER"

End Module
