Option Explicit On

Imports VTBase70.modOTError
Imports VTBase70.EOTFillFlags
Imports VTBase70.EOTAlarmFlags
Imports VTBase70.EClearAction

Imports ICSharpCode.SharpZipLib

Imports VTVendorUtils70.CVendorsUtils


Public Module modNSDataMain
    'Project Definitions:
    Friend Const PROJECT_NAME As String = "DataFeed"           '<-- Name used for app.path app.data folders no spaces
    Friend Const PROJECT_NAME_SHORT As String = "NSData"
    Friend Const PROJECT_NAMESPACE As String = "FenreTec"

    Friend Const PROJECT_ASSEMBLY_KEY As String = "V:\VB60\Dlls\NSData.snk"

    ''' <summary>
    ''' These paths start with a backslash, so they are meant to be joined to a folder path that has
    ''' no trailing backslash.
    ''' </summary>
    Friend Const VENDORSDATABASE As String = "\Dlls\Vendors.otd"
    Friend Const INDEXTRANSLATIONID As String = "NSData"
    ''' <summary>
    ''' The translation IDs are kept as strings, so any comparison against them is textual.
    ''' </summary>
    Friend Const VENDORTRANSLATIONID As String = "11"
    Friend Const VENDORTRANSLATIONIDFUTURES As String = "14"

    Friend Const WEBINI As String = "\Database\VTWeb.INI"

    Friend Const INI_DB As String = "\VT.otd"                  'VT.otd INI database
    Friend Const INI_TABLE As String = "INI"                   'VT.otd INI table

    Friend mnConnectionHandle As Int32 'Last assigned connection handle

    ''' <summary>
    ''' These start as empty strings. gsRootPath and gsPath below start as Nothing until they are
    ''' assigned, so calling a member such as Length on them fails before then.
    ''' </summary>
    Public gsAdminMessageTitle As String = ""
    Public gsAdminMessageText As String = ""
    Public gsComputerId As String = ""
    Public gsRootPath As String
    Public gsPath As String

    Public goDPMgr As VTBase70.IOTDPMgr
    Public goIndiLib As VTBase70.CIndicatorLibBase
    ''' <summary>
    ''' Window handles stay IntPtr.Zero until they are assigned.
    ''' </summary>
    Public gnAppWindow As IntPtr
    Public gnFLAppWindow As IntPtr
    Public gbServerScans As Boolean
    Public gnAdminMessageId As Int32

    Public goSymbolListManager As CSymbolListManager
    Public goGroupsManager As CCustomGroupManager

    'Indicates if Admin Message was successfully Saved:
    Friend gbAdminMsgSaved As Boolean

    ' The vendors' symbol translation (VTVendorUtils70) and the server scans control are not in the
    ' repository and nothing uses these two: they stay untyped.
    Friend moTranslation As Object
    Friend mnTranslation As Integer

    Friend gctlOmniScans As Object
    Friend goSecurity As CSecurity

    '--Storage: the symbols databases and the history files of the Data folder
    Public goDBCD As CDBCD
    Public goDBUpdates As CDBUpdates
    Friend gsDalrizaINI As String

    'Omni Data INI file
    Friend gsOmniDataINI As String

    '--Symbol lists: the SQL of their fundamental rules, and the scans of their technical rules, which
    '  need the VBA script host: it is not part of this program, so goTechnicalScans stays Nothing
    Public goFundamentalScans As CFundamentalScans
    Public goTechnicalScans As ITechnicalScans

End Module
