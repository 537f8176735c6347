''' <summary>
''' Holds a scale's origin and its width and height as Singles.
''' </summary>
<System.Runtime.InteropServices.Guid("9A37001D-77B5-470F-9335-D8D06075DF13")> _
Public Structure tScale
    Public fOriginX As Single
    Public fOriginY As Single
    Public fWidth As Single
    Public fHeight As Single
End Structure
