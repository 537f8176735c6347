Option Strict Off
Option Explicit On

Module modGlobals
    Public goMouse As New CBusy
    Public goSecurity As New CSecurityEx
    ''' <summary>
    ''' These single instances are created when the module is first used, so every caller shares the
    ''' same busy cursor, security object and DAO engine.
    ''' </summary>
    Public goDBEngine As dao.DBEngine = New dao.DBEngine

    Public gsProductINI As String   'OT.INI holds SYSTEMDIR, WORKSPACESDIR and PROFILESDIR
    Public gsWinSysDir As String    'Directory of the Windows DLL's
    Public gsWinDir As String       'Windows root directory
    Public gsWinDrive As String     'Drive on which windows is installed
    Public gsTempDir As String      'Windows Temp Directory
    Public gsProductDir As String   'VT install directory
    Public gsAppPath As String      'location of vyapi.dll when called by the VBA shell
    Public gsCommonDir As String    'Common files location (typically c:\program files\common files)
End Module
