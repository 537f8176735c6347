' A stand-in for System.Runtime.InteropServices.Marshal.GetExceptionPointers, the one member of
' Marshal that the program calls: Mono does not implement it and throws NotImplementedException,
' which inside the program's Catch ... When filters would turn every handled error into an
' unhandled one. Declared as a module in the global namespace, this Marshal (and, unqualified, its
' GetExceptionPointers) is found before the one that the files import, in Visual Basic and C#.
Option Strict On
Option Explicit On

Public Module Marshal

    ''' <summary>
    ''' There are no native exception records here, so no pointer to them: IntPtr.Zero.
    ''' </summary>
    Public Function GetExceptionPointers() As IntPtr
        Return IntPtr.Zero
    End Function

End Module
