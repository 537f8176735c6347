Option Strict Off
Option Explicit On

''' <summary>
''' Base of a plug-in library's descriptor, one in each plug-in assembly: the library's
''' identifier, its display name and the menu category under which its plug-ins are listed.
''' </summary>
Public MustInherit Class CLibraryBase

    Public MustOverride ReadOnly Property LibraryID() As Integer

    Public MustOverride ReadOnly Property Name() As String

    Public MustOverride ReadOnly Property MenuCategory() As String

End Class
