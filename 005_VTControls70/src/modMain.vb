Imports VTBase70

Module modMain

    Public gsAppPath As String

    'In order to load the textures, the textures must refer to the VTApplication (search paths)!
    Public Declare Function GetClassLong Lib "user32" Alias "GetClassLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer) As Integer
    Public Declare Function SetClassLong Lib "user32" Alias "SetClassLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal wNewWord As Integer) As Integer

    Public Const GCL_STYLE = (-26)
    Public Const CS_DBLCLKS = 8

    Public Const MK_SHIFT = &H4

    'Texture file - is provided among the other images for the application
    Public Const TEXTUREPATH = "\Textures\Controls.bmp"
    ''' <summary>
    ''' U and V are both divided by this one value, so the coordinates assume a square bitmap with
    ''' this side length.
    ''' </summary>
    Public Const TEXTURESIZE As Short = 256
    Public Const TEXTURETRANSPARENCY = &HFFFF00FF                'the first color in the bitmap

    ''' <summary>
    ''' One slot per enuTextureID below nMaxTexture. All slots start as Nothing.
    ''' </summary>
    Public gaoTexture(IVTControls.enuTextureID.nMaxTexture - 1) As CTexturedSquare

End Module
