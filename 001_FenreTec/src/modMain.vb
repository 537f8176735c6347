' Declares the program's fixed names, relative paths and identifiers, plus the global handles,
' managers and strings that the rest of the program shares, with no logic of its own.
Option Strict Off
Option Explicit On
Imports VTVendorUtils70
Imports VTBase70
Imports FenreTec.VTNSConversionModule
Imports VTEditor70


''' <summary>
''' Module members are implicitly shared, so each variable below is a single instance per process,
''' reachable without qualification from anywhere in the project.
''' </summary>
Public Module modMain

#Region "Constants"
    Friend Const PROJECT_NAME As String = "DataFeed"
    Friend Const PROJECT_NAME_SHORT As String = "NSData"
    Friend Const PROJECT_NAMESPACE As String = "FenreTec"
    Friend Const PROJECT_ASSEMBLY_KEY As String = "V:\VB60\Dlls\NSData.snk"
    ''' <summary>
    ''' These path constants begin with a backslash, so append them to a folder path that has no
    ''' trailing backslash, or the separator doubles.
    ''' </summary>
    Friend Const VENDORSDATABASE As String = "\Dlls\Vendors.otd"
    Friend Const INDEXTRANSLATIONID As String = "NSData"
    Friend Const FUTURESTRANSLATIONID As String = "11"
    Friend Const WEBINI As String = "\Database\VTWeb.INI"
    Friend Const INI_DB As String = "\VT.otd"
    Friend Const INI_TABLE As String = "INI"
#End Region

#Region " Private Structure "

#End Region

#Region " Private Members "
    Friend mnConnectionHandle As Integer
#End Region

#Region " Public Members "
    Public gsRootPath As String
    Public gsPath As String
    Public goDPMgr As IOTDPMgr
    Public goIndiLib As CIndicatorLibBase
    Public gnAppWindow As IntPtr
    Public gnFLAppWindow As IntPtr
    Public gnAdminMessageId As Integer
    Public goSymbolListManager As CSymbolListManager
    Public goGroupsManager As CCustomGroupManager
    ''' <summary>
    ''' Unlike gsRootPath and gsPath, which start as Nothing, these start empty, so string members
    ''' can be called on them before any assignment.
    ''' </summary>
    Public gsAdminMessageTitle As String = ""
    Public gsAdminMessageText As String = ""
    Public gsComputerId As String = ""
#End Region

#Region " Internal Members "
    Friend gbAdminMsgSaved As Boolean
    Friend moTranslation As CVendorsUtils
    Friend mnTranslation As Integer
    Friend gctlOmniScans As ctlOmniScans
    Friend goSecurity As CSecurity
    Friend gsDalrizaINI As String
    Friend gsOmniDataINI As String
#End Region

#Region " Enumerations "
#End Region

#Region " Property Variables "
#End Region


End Module
