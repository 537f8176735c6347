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

End Class
