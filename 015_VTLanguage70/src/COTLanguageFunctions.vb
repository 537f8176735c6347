Option Strict Off
Option Explicit On

Namespace Editor

    ''' <summary>
    ''' Marks a function of the script language, which the editor lists.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class COTLanguageFunctions
        Inherits Attribute

    End Class

End Namespace
