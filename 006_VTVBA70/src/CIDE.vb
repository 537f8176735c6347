Option Strict On
Option Explicit On

''' <summary>
''' The VBA script host's editor and compiler, as its callers read it. The host is not part of
''' this program: no CIDE is made, and modGlobals.goIDE stays Nothing.
''' </summary>
Public MustInherit Class CIDE

    ''' <summary>
    ''' Whether the global script modules compiled.
    ''' </summary>
    Public MustOverride ReadOnly Property GlobalCompiled() As Boolean

    ''' <summary>
    ''' The compile errors of the global script modules.
    ''' </summary>
    Public MustOverride ReadOnly Property GlobalErrorString() As String

    ''' <summary>
    ''' The folder, below the program's VBA folder, that holds the compiled scripts of one module of
    ''' the given script type, e.g. "\TradePlans\_Alpha_B1". Begins with a backslash.
    ''' </summary>
    Public Shared Function GetScriptDirectory(ByVal nScriptType As VTBase70.enumVBAScriptType, ByVal sModule As String) As String
        Return "\" & [Enum].GetName(GetType(VTBase70.enumVBAScriptType), nScriptType).Substring(3) & "\" & sModule
    End Function

End Class
