' Holds compile-time constants: the product executable name and a set of GUID strings written as
' hex groups without braces. The module has no procedures or state, and each value is substituted
' where it is used, so it cannot change at run time.
Option Strict Off
Option Explicit On

Module modGUIDs
    ''' <summary>
    ''' The module has no access modifier and so is Friend, which keeps this Public constant visible
    ''' only inside the assembly.
    ''' </summary>
    Public Const PRODUCTEXENAME = "VisualTrader50"

    ' ---------------------------------------------------------------
    ' NOTE!!!  DO NOT DELETE THE FOLLOWING IMMUTABLE DECLARATIONS!!!
    '          These values WILL BE USED for importing legacy data.
    ' ---------------------------------------------------------------

    Friend Const ASSEMBLY_GUID As String = "14327D9B-6D17-4247-951A-48278D3AE8C4"
    Friend Const INSINIGUID As String = "794E9735-8134-43F9-8C5F-365663504D99"
    Friend Const INSDisplaySettingsGUID As String = "6349536A-732D-4B6A-85B0-88C215036ED1"
    ''' <summary>
    ''' The ClassId and InterfaceId constants come in pairs under a shared name prefix, here and for
    ''' CBusy below.
    ''' </summary>
    Friend Const CIniClassId As String = "CA5674B8-B985-4DA4-85B0-B91B77C0BCAB"
    Friend Const CIniInterfaceId As String = "121494A2-43AE-405E-A226-4479AAA68182"
    Friend Const enuMousePointers_GUID As String = "C3658C0B-E15F-4F80-8AE3-3BF9E2D13DE1"
    Friend Const INSMouseCBGUID As String = "C861E220-FC5E-4C04-A38F-CE85AC6B6EFF"
    Friend Const INSMouseGUID As String = "F7E3F966-241A-4D3C-8547-CDCCC7F2040E"
    Friend Const CBusyClassId As String = "85AEC40E-1CD8-4AAD-87D1-A548D097D3AF"
    Friend Const CBusyInterfaceId As String = "AB8FAAB7-73DE-46D1-A120-EB3F1892C190"
    Friend Const INSMouseFormGUID As String = "2AA591FC-C48A-4CFB-9A79-68A7C7DA37D8"
    Friend Const IOTProcessStatusGUID As String = "4383954E-78A2-4012-91A5-DCD6A22328EF"
    Friend Const enuOSVersion_GUID As String = "80647736-3A6A-4354-959F-EAB29815D064"
    ''' <summary>
    ''' Option Strict Off allows this constant and PRODUCTEXENAME to omit As, and each one takes
    ''' String from its literal.
    ''' </summary>
    Friend Const enuLineStyle_GUID = "7425C4BE-999A-45E8-80E6-AF2C7815F457"
    Friend Const ListItem_GUID As String = "B985AC52-5559-4378-B610-6FB3702F92D0"

End Module
