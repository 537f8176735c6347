' Wraps the CMeasureNetPercent base as a "Trend" measurement, with its display name taken from
' TL("Trend"). Its single parameter, index 0, is a bar count. The class keeps the bar count in
' mnNumBars and also passes it to the base class's Parameter(0).
Imports System.Runtime.InteropServices
Imports VTBase70

<ComClass("370C806A-9001-4CBE-9CBA-B38063DF2B29", "1CBC4F82-C17F-43C9-B38F-160D0D6EE1E5")> _
Public Class CMeasureTrend
	Inherits CMeasureNetPercent
    Private mnNumBars As Integer

    Public Overrides ReadOnly Property DisplayName() As String
		Get
            Dim sNativeInfo As String = String.Empty

            Try
                DisplayName = TL("Trend")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
                Exit Property
            End Try
		End Get
	End Property

    Public Overrides Property Parameter(ByVal nParameter As Short) As Single
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                If nParameter = 0 Then
                    ' Only index 0 is answered; any other index leaves the property at Single's
                    ' default of 0.
                    Parameter = mnNumBars
                    Exit Property
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            If nParameter = 0 Then
                ' CInt rounds to nearest with ties to even, so 2.5 becomes 2 and 3.5 becomes 4; a
                ' value beyond Integer's range throws, and this setter has no Try block.
                mnNumBars = CInt(fValue)
                ' Forwarding keeps the base class's Parameter(0) equal to mnNumBars; setting only
                ' the field would leave the base value unchanged.
                MyBase.Parameter(0) = mnNumBars
            End If

            Exit Property
        End Set
	End Property

End Class
