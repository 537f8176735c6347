''' <summary>
''' Gathers a symbol's ticker, country, exchange, type, name, sector, group, subgroup and index into
''' one record with a fixed COM Guid. Each string field carries MarshalAs BStr, so when the
''' structure is marshalled to unmanaged code the strings travel as COM BSTRs rather than as plain
''' character pointers.
''' </summary>
<System.Runtime.InteropServices.Guid("79E27AB5-BBF2-421A-BD5D-865EC2D4FC50")> _
Public Structure tSymbol
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sSymbol As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sCountry As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sExchange As String
    ''' <summary>
    ''' With no MarshalAs attribute, this field crosses as the enum's underlying 32-bit integer, so
    ''' enuSymbolTypeInvalid arrives as -1.
    ''' </summary>
    Dim nSymbolType As enuSymbolType
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sName As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sSector As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sGroup As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sSubGroup As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sIndex As String
End Structure
