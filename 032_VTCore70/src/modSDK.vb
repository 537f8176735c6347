Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' The registry of the plug-ins: one object of each trading system and each measurement, and the stops' names, that the
''' plug-in assemblies in the program's folder hold, made once at start (LoadPlugins, called by
''' CCoreLib.PreInit).
''' </summary>
Public Module modSDK

    ''' <summary>
    ''' The trading systems, keyed by ProgID ("Assembly.Class").
    ''' </summary>
    Public gcolAllSystemObjects As Generic.SortedList(Of String, CSystemBase)

    ''' <summary>
    ''' The measurements (CMeasurementBase), keyed by display name; of two with one name the
    ''' first found is kept.
    ''' </summary>
    Public gcolAllMeasurements As SortedList

    ''' <summary>
    ''' The stops (CStopBase), their ProgIDs keyed by name, as IOTUtility.CreateStop takes them.
    ''' </summary>
    Public gcolAllStops As SortedList

    ''' <summary>
    ''' Loads every DLL of sAppPath and makes one object of each public class there that
    ''' inherits CSystemBase, CMeasurementBase or CStopBase. A file that is no .NET assembly is passed over;
    ''' one that fails to load or whose plug-ins fail to be made is logged and passed over.
    ''' </summary>
    Public Sub LoadPlugins(ByVal sAppPath As String)
        gcolAllSystemObjects = New Generic.SortedList(Of String, CSystemBase)
        gcolAllMeasurements = New SortedList
        gcolAllStops = New SortedList

        For Each sFile As String In Directory.GetFiles(sAppPath, "*.dll")
            Dim sNativeInfo As String = String.Empty
            Try
                For Each oType As Type In Assembly.LoadFrom(sFile).GetExportedTypes
                    If oType.IsAbstract Then Continue For
                    If oType.IsSubclassOf(GetType(CSystemBase)) Then
                        gcolAllSystemObjects(oType.FullName) = CType(Activator.CreateInstance(oType), CSystemBase)
                    ElseIf oType.IsSubclassOf(GetType(CMeasurementBase)) Then
                        Dim oMeasurement As CMeasurementBase = CType(Activator.CreateInstance(oType), CMeasurementBase)
                        If Not gcolAllMeasurements.ContainsKey(oMeasurement.DisplayName) Then gcolAllMeasurements.Add(oMeasurement.DisplayName, oMeasurement)
                    ElseIf oType.IsSubclassOf(GetType(CStopBase)) Then
                        Dim oStop As CStopBase = CType(Activator.CreateInstance(oType), CStopBase)
                        If Not gcolAllStops.ContainsKey(oStop.Name) Then gcolAllStops.Add(oStop.Name, oType.FullName)
                    End If
                Next
            Catch ex As BadImageFormatException
                ' A native DLL, which holds no plug-ins.
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description & " (" & sFile & ")", ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        Next
    End Sub

End Module
