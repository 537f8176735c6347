' A stand-in for the maker's web service (the OT web service) and for the proxy class of 024's web
' reference (VTWeb70.OTWebService), which cannot be had here: there is no server and its address is
' unknown. It answers in-process: every registration code is refused, an order's execution is never
' recorded, and the latest release is the one set in the settings table (section WebService, items
' LatestRelease, a version like 7.0.2.30, and PreRelease).
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports VTUtility70

Namespace OTWebService

    Public Class OTWebService
        Inherits Component

        Private Const INI_SECTION As String = "WebService"

        ''' <summary>
        ''' Checks the registration codes of the user sUserID. No licence can be registered here:
        ''' abValid holds False for each code, and the answer is False.
        ''' </summary>
        Public Function CheckRegCodes(ByVal sUserID As String, ByVal sPassword As String, ByVal asRegCodes() As String, ByRef abValid() As Boolean) As Boolean
            abValid = New Boolean(If(asRegCodes Is Nothing, 0, asRegCodes.Length) - 1) {}
            Return False
        End Function

        ''' <summary>
        ''' The service records that a customer's live order was executed at a broker. Nothing is
        ''' recorded here: always False.
        ''' </summary>
        Public Function SetOrderExecution(ByVal dExecuted As Date, ByVal nCustNum As Integer, ByVal sBroker As String, ByVal sAccountName As String) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' The latest release and whether it is a pre-release, as set in the settings table; False
        ''' when none is set.
        ''' </summary>
        Public Function GetLatestRelease(ByRef sRelease As String, ByRef bPreRelease As Boolean) As Boolean
            sRelease = modUtilityMain.goGlobals.goIni.LoadData(INI_SECTION, "LatestRelease", String.Empty)
            bPreRelease = modUtilityMain.goGlobals.goIni.LoadData(INI_SECTION, "PreRelease", False)
            Return sRelease.Length > 0
        End Function

    End Class

End Namespace
