Option Strict Off
Option Explicit On

Namespace AssemblyCache

    ''' <summary>
    ''' The enumerator of the assembly cache that Controllers.GetEnumerator hands back.
    ''' </summary>
    <System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.Guid("21B8916C-F28E-11D2-A473-00C04F8EF448"), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)> _
    Public Interface IAssemblyEnum
    End Interface

    ''' <summary>
    ''' Which of the assembly caches GetEnumerator lists.
    ''' </summary>
    <Flags()> _
    Public Enum CacheFlags
        ZAP = &H1
        GAC = &H2
        DOWNLOAD = &H4
    End Enum

End Namespace
