' Names a strategy with three flags, each marshalled as a COM VARIANT_BOOL, where True is -1
' rather than 1.
Imports System.Runtime.InteropServices

<Guid("A4704E57-6E96-4D44-8476-D10B8D8800E7")> _
Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> _
    Public sName As String
    <MarshalAs(UnmanagedType.VariantBool)> _
    Public bMechanicalExits As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> _
    Public bNonOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> _
    Public bDynOptimized As Boolean

End Structure
