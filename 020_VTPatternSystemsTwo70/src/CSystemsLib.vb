' Identifies this pattern-system library to the host through a fixed numeric ID, display name and
' menu category, each overriding a CLibraryBase property.
Imports VTBase70

Public Class CSystemsLib
    Inherits VTBase70.CLibraryBase

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Const ObjectName As String = "SystemsLib.LibraryID"

            Dim NErr As String = String.Empty
            Try

                ' Each getter wraps a constant in the shared native-exception filter. If the
                ' filter ever caught something, the getter would end without a Return and yield 0
                ' or Nothing.
                Return 211 'Pattern Systems 2.0

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, NErr)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NErr, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Const ObjectName As String = "SystemsLib.Name"
            Dim NErr As String = String.Empty
            Try

                Return "Chart Pattern Systems 2.0"

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, NErr)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NErr, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Const ObjectName As String = "SystemsLib.MenuCategory"
            Dim NErr As String = String.Empty
            Try

                Return "CPS"

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, NErr)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & NErr, False)
            End Try
        End Get
    End Property
End Class
