' Binds the native Fusion.dll CreateAssemblyEnum export so managed code can get an enumerator over
' assembly cache entries.
Namespace AssemblyCache
Public Class Controllers

    ''' <summary>
    ''' The Integer result is the native HRESULT, ppAsmCache receives the enumerator, and dwFlags
    ''' selects the cache.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Fusion.dll", EntryPoint:="CreateAssemblyEnum", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Shared Function GetEnumerator(ByRef ppAsmCache As IAssemblyEnum, ByVal pAppCtx As IntPtr, ByVal pName As IntPtr, ByVal dwFlags As CacheFlags, ByVal pvReserved As IntPtr) As Integer
    End Function

End Class
End Namespace
