' Callback for chart right-clicks, passing which menu was hit and the click coordinates.
Imports System.Runtime.InteropServices

<Guid("093B167B-F7B6-4A80-84D0-83D8AF993126")> Public Interface INSChartMenuEvents
	Sub RightClick(ByVal nMenu As enuChartRightClick, ByVal fX As Single, ByVal fY As Single)

	''' <summary>
	''' Values are fixed at 0 to 7, so renumbering changes what existing callers send.
	''' </summary>
	<Guid("D4CEA57D-5CFD-46A1-8A5E-34310FACEC3D")> Enum enuChartRightClick
		enuChartRightClickMain = 0
		enuChartRightClickTemplates = 1
		enuChartRightClickTimeFrame = 2
		enuChartRightClickSymbol = 3
		enuChartRightClickSynchronization = 4
		enuChartRightClickAutoScale = 5
		enuChevronRightClick = 6
		enuStopsRightClick = 7
	End Enum
End Interface
