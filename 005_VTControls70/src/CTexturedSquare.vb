Imports VTBase70

' ******************************************************************************************************************************************************************************************************
' CTexturedSquare:
' ******************************************************************************************************************************************************************************************************
Public Class CTexturedSquare
    ' The bitmap is part of asbtract character/vector set, its size is a constant. Information is provided separate for each texture.
    Friend mlTransparentColor As Integer
    ''' <summary>
    ''' InitializeTexture sets this to TEXTURESIZE and uses it there as the divisor for every
    ''' texture coordinate.
    ''' </summary>
    Friend mnBitmapSize As Integer
    ''' <summary>
    ''' The coordinates are stored as fractions of the bitmap size, aimed at pixel centres: (pixel +
    ''' 0.5) / 256. Pixel 0 gives 0.001953125 and pixel 255 gives 0.998046875. The fields are
    ''' Friend, so only this assembly writes them, and other callers read them through the fTU/fTV
    ''' properties.
    ''' </summary>
    Friend mfTU1, mfTV1, mfTU2, mfTV2, mfTU3, mfTV3, mfTU4, mfTV4 As Single            ' This is where the clients get the texture coords.
    ' ****************************************************************************
    ' Buttons, checkboxes, labels
    ' ****************************************************************************
    ' Texture width/height is defaulted. The width could be even greater than 128, for glyph and text buttons for instance.
    Public nWidth, nHeight As Integer
    ' Does the texture include some margines for the borders or are the borders stored 1 pixel inside the bitmap cell
    Public bCaptionUsesBorder As Boolean
    ' If the border is included in the bitmap then the border is provided separate (pixels)
    Public nBorderWidth, nBorderHeight As Integer
    ' The texture may have different visualizations offsetted by the base size (either the complete bitmap cell or the inner area without borders)
    ' No offset indicates the most common bitmap which is the default one.
    ' Any offset must also be a multiple of nWidth/nHeight
    Public nOffsetX_Clicked As Integer
    Public nOffsetY_Clicked As Integer
    Public nOffsetX_MouseOver As Integer
    Public nOffsetY_MouseOver As Integer
    ' ****************************************************************************
    ' Scrollbars
    ' ****************************************************************************
    Public nPXHeight As Integer      ' The height of the complete scrollbar texture (each part has full width)
    ''' <summary>
    ''' These are Single even though the names look like integers. InitializeTexture fills this one
    ''' from nBorderWidth, nPXWidthBand from nWidth, and nPXWidthSlider from nWidth2.
    ''' </summary>
    Public nPXWidthArrow As Single      ' The exact width of the left/right arrow (which is the same like the scrollbar height)
    Public nPXWidthBand As Single       ' The exact width of the scrollbar left/right band
    Public nPXWidthSlider As Single     ' The exact width of the slider
    ''' <summary>
    ''' Both are filled from the same clicked offsets as nOffsetX_Clicked and nOffsetY_Clicked.
    ''' </summary>
    Public nOffsetX_LeftRightClicked As Integer   ' X-Offset for clicked left/right arrow
    Public nOffsetY_LeftRightClicked As Integer   ' Y=0 implied!
    ' ****************************************************************************
    ' Checkboxes, Combo boxes, Option Buttons
    ' ****************************************************************************
    Public nPXWidth As Integer      ' The height of the arrow part of the control (the total width is twice the arrow)
    ''' <summary>
    ''' InitializeTexture fills these from the same arguments as the scrollbar fields: nBorderWidth,
    ''' nBorderHeight, nHeight and nHeight2, plus the clicked offsets again.
    ''' </summary>
    Public nPXHeightArrow As Single      ' The exact height of the arrowpart of the control (which is the same like the total control width)
    Public nPXHeightBand As Single       ' The exact height of the left/right band
    Public nPXHeightSlider As Single     ' The exact height of the slider
    Public nOffsetX_TopBottomClicked As Integer   ' X-Offset for clicked top/bottom arrow
    Public nOffsetY_TopBottomClicked As Integer   ' Y=0 implied!
    ' ****************************************************************************
    ' Selection
    ' ****************************************************************************
    Public nOffsetX_Selected As Integer
    ''' <summary>
    ''' InitializeTexture always gives Selected and Checked the same State1 offsets, so one bitmap
    ''' cell serves both.
    ''' </summary>
    Public nOffsetY_Selected As Integer
    ' ****************************************************************************
    ' Checkboxes and Option Buttons
    ' ****************************************************************************
    Public nOffsetX_Checked As Integer
    Public nOffsetY_Checked As Integer
    ''' <summary>
    ''' Filled from the State2 offsets.
    ''' </summary>
    Public nOffsetX_Grayed As Integer
    Public nOffsetY_Grayed As Integer

    ''' <summary>
    ''' The filter runs before the stack unwinds, so GetExceptionPointers still describes the
    ''' failing exception. sNativeStack is passed into the filter and then into the log text. When
    ''' the filter declines, the exception propagates to the caller. When it accepts, the getter
    ''' ends without Return and yields 0. The getters below follow the same pattern.
    ''' </summary>
    Public ReadOnly Property nBitmapSize() As Integer
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mnBitmapSize
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Read-only view of mfTU1. The eight getters pair one to one with the eight Friend coordinate
    ''' fields.
    ''' </summary>
    Public ReadOnly Property fTU1() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mfTU1
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
            End Try

        End Get
    End Property


    Public ReadOnly Property fTV1() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mfTV1
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
            End Try

        End Get
    End Property


    Public ReadOnly Property fTU2() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mfTU2
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
            End Try

        End Get
    End Property


    Public ReadOnly Property fTV2() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mfTV2
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
            End Try

        End Get
    End Property


    Public ReadOnly Property fTU3() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mfTU3
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
            End Try

        End Get
    End Property


    Public ReadOnly Property fTV3() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mfTV3
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
            End Try

        End Get
    End Property


    Public ReadOnly Property fTU4() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mfTU4
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
            End Try

        End Get
    End Property


    Public ReadOnly Property fTV4() As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return mfTV4
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
            End Try

        End Get
    End Property

End Class
