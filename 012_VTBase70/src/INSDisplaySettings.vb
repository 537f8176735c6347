' Declares lookups of line width, color and style by section and item, each taking a default
' value.
Imports System.Runtime.InteropServices

<Guid("D335C8BD-314E-4F43-B0BC-594B34291379")> Public Interface INSDisplaySettings
	Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short
	Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer
	Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle
End Interface
