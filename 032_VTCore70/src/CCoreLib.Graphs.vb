Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The Test menu's error-handling items and its test of the drawing tools' settings.
''' </summary>
Partial Public Class CCoreLib

#Region " IVTMDIMain, error handling "

    Public Sub mnuTestErrorHandlingSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingSolvedClick
        RaiseTestError(True)
    End Sub

    Public Sub mnuTestErrorHandlingUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingUnsolvedClick
        RaiseTestError(False)
    End Sub

    Public Sub mnuTestErrorHandlingGraphsSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingGraphsSolvedClick
        Call New VTGraphs70.COTGraphsLib().TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingGraphsUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingGraphsUnsolvedClick
        Call New VTGraphs70.COTGraphsLib().TestErrorHandling(False)
    End Sub

    Public Sub mnuTestErrorHandlingControlsSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingControlsSolvedClick
        Call New VTControls70.CVTControlsLib().TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingControlsUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingControlsUnsolvedClick
        Call New VTControls70.CVTControlsLib().TestErrorHandling(False)
    End Sub

    Public Sub mnuTestErrorHandlingReportingEngineSolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingReportingEngineSolvedClick
        Call New VTReportingEngine70.CReportingEngineLib().TestErrorHandling(True)
    End Sub

    Public Sub mnuTestErrorHandlingReportingEngineUnsolvedClick() Implements IVTMDIMain.mnuTestErrorHandlingReportingEngineUnsolvedClick
        Call New VTReportingEngine70.CReportingEngineLib().TestErrorHandling(False)
    End Sub

    ''' <summary>
    ''' The core's own error: raises -1 when marked solved, else -2, and logs it as the libraries'
    ''' TestErrorHandling do.
    ''' </summary>
    Private Sub RaiseTestError(ByVal bErrorHasBeenSolved As Boolean)
        Dim sStackTrace As String = String.Empty

        Try
            Err.Raise(CInt(IIf(bErrorHasBeenSolved, -1, -2)), "CCoreLib.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

#End Region

#Region " IVTMDIMain, graphical objects "

    ''' <summary>
    ''' Test > Graphical objects: saves the settings of every drawing tool of the graph library,
    ''' loads them into a new one of its kind, and reports each that does not come back equal.
    ''' </summary>
    Public Sub mnuTestGraphicalObjectsClick() Implements IVTMDIMain.mnuTestGraphicalObjectsClick
        Dim sNativeInfo As String = String.Empty
        Try
            Dim colFailed As New Generic.List(Of String)
            Dim nTools As Integer

            For Each oType As Type In GetType(VTGraphs70.COTGraphsLib).Assembly.GetTypes()
                If oType.IsSubclassOf(GetType(CDrawSettingsBase)) AndAlso Not oType.IsAbstract Then
                    nTools += 1
                    If Not GraphSettingsComeBack(oType) Then colFailed.Add(oType.Name)
                End If
            Next

            ReportTest(TL("Graphical objects"), TL("%1 drawing tools saved and reloaded, %2 did not come back equal", nTools, colFailed.Count) & If(colFailed.Count = 0, String.Empty, vbCrLf & String.Join(", ", colFailed.ToArray)))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Gives each field of a new oType that the tool's callers set (Public or Friend) a value of its
    ''' own, saves it, loads that into a second one and saves that again; True when the second save
    ''' is the same as the first.
    ''' </summary>
    Private Function GraphSettingsComeBack(ByVal oType As Type) As Boolean
        Dim oSettings As CDrawSettingsBase = CType(Activator.CreateInstance(oType, True), CDrawSettingsBase)
        Dim oReloaded As CDrawSettingsBase = CType(Activator.CreateInstance(oType, True), CDrawSettingsBase)
        Dim nValue As Integer
        Dim abyData() As Byte

        For Each oField As FieldInfo In oType.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            If oField.IsPublic OrElse oField.IsAssembly Then
                nValue += 1
                If oField.FieldType Is GetType(Date) Then
                    oField.SetValue(oSettings, DateSerial(2000, 1, 1).AddDays(nValue))
                ElseIf oField.FieldType Is GetType(Boolean) Then
                    oField.SetValue(oSettings, True)
                ElseIf oField.FieldType Is GetType(String) Then
                    oField.SetValue(oSettings, "Test" & nValue)
                ElseIf oField.FieldType.IsEnum Then
                    oField.SetValue(oSettings, [Enum].ToObject(oField.FieldType, nValue))
                Else
                    oField.SetValue(oSettings, Convert.ChangeType(nValue, oField.FieldType))
                End If
            End If
        Next

        abyData = oSettings.WriteToBinary()
        Return oReloaded.LoadFromBinary(abyData) AndAlso abyData.SequenceEqual(oReloaded.WriteToBinary())
    End Function

#End Region

End Class
