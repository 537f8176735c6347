' Exposes the controls library to COM clients. It sets up error logging and fills the shared
' gaoTexture table, one entry per texture style, with sizes, state offsets and texture coordinates
' that Textures hands back. Every member uses the same Try/Catch: its When filter passes the
' native exception pointers to FilterNativeException before the stack unwinds. Only when that
' filter returns True does LogError record the managed and native stacks; otherwise the exception
' reaches the caller.
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

<ComClass(CVTControlsLibClassID, CVTControlsLibInterfaceID, CVTControlsLibEventID)>
Public Class CVTControlsLib
    Public Sub InitError(ByVal sAppPath As String, ByVal sLogFileName As String)
        Dim sNativeStack As String = String.Empty
        Try
            ' The path is kept in the module-wide gsAppPath before modOTError is initialised with
            ' it and the log file name.
            gsAppPath = sAppPath
            modOTError.InitError(sAppPath, sLogFileName)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
        End Try

    End Sub
    Public Function ErrorOccurred() As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            ' If the filter catches an exception before this assignment, the function returns
            ' False, the default of an unassigned Boolean.
            ErrorOccurred = modOTError.ErrorOccurred()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
        End Try

    End Function



    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        Dim sNativeStack As String = String.Empty
        Try
            ' Raises error number -1 or -2, chosen through TIIf from bErrorHasBeenSolved, so the
            ' filtered catch and LogError path can be exercised on demand.
            Err.Raise(TIIf(bErrorHasBeenSolved, -1, -2), "CVTControls.TestErrorHandling", "Testing error handling")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
        End Try

    End Sub


    'textures
    Public Sub InitializeTexture(ByVal nStyle As IVTControls.enuTextureID, ByVal bCaptionUsesBorder As Boolean, ByVal nBorderWidth As Integer, ByVal nBorderHeight As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal nWidth2 As Integer, ByVal nHeight2 As Integer, ByVal nOffsetX_MouseOver As Integer, ByVal nOffsetY_MouseOver As Integer, ByVal nOffsetX_Clicked As Integer, ByVal nOffsetY_Clicked As Integer, ByVal nOffsetX_State1 As Integer, ByVal nOffsetY_State1 As Integer, ByVal nOffsetX_State2 As Integer, ByVal nOffsetY_State2 As Integer, ByVal nTU1 As Integer, ByVal nTV1 As Integer, ByVal nTU2 As Integer, ByVal nTV2 As Integer, ByVal nTU3 As Integer, ByVal nTV3 As Integer, ByVal nTU4 As Integer, ByVal nTV4 As Integer)
        ' One parameter set serves every control family, so a value's meaning depends on nStyle.
        ' For example, nBorderWidth becomes the border width, the horizontal arrow width and the
        ' vertical control's nPXWidth. The Clicked offsets are reused for both arrow-click
        ' offsets.
        Dim sNativeStack As String = String.Empty
        Try
            Dim sTexture As String = AppPath() & TEXTUREPATH
            Dim nBitmapSize As Integer = TEXTURESIZE

            With gaoTexture(nStyle)
                ' This keeps nBitmapSize on the texture equal to the divisor used for the
                ' coordinates below.
                .mnBitmapSize = nBitmapSize
                .mlTransparentColor = TEXTURETRANSPARENCY

                .bCaptionUsesBorder = bCaptionUsesBorder
                .nWidth = nWidth
                .nHeight = nHeight
                .nBorderWidth = nBorderWidth
                .nBorderHeight = nBorderHeight
                .nOffsetX_MouseOver = nOffsetX_MouseOver
                .nOffsetY_MouseOver = nOffsetY_MouseOver
                .nOffsetX_Clicked = nOffsetX_Clicked
                .nOffsetY_Clicked = nOffsetY_Clicked
                ' State1 feeds both the Selected and Checked offsets, and State2 feeds the Grayed
                ' offsets.
                .nOffsetX_Selected = nOffsetX_State1
                .nOffsetY_Selected = nOffsetY_State1
                .nOffsetX_Checked = nOffsetX_State1
                .nOffsetY_Checked = nOffsetY_State1
                .nOffsetX_Grayed = nOffsetX_State2
                .nOffsetY_Grayed = nOffsetY_State2

                .nPXWidthArrow = nBorderWidth
                .nPXHeight = nBorderHeight
                .nPXWidthBand = nWidth
                .nPXWidthSlider = nWidth2
                .nOffsetX_LeftRightClicked = nOffsetX_Clicked
                .nOffsetY_LeftRightClicked = nOffsetY_Clicked

                .nPXWidth = nBorderWidth
                .nPXHeightArrow = nBorderHeight
                .nPXHeightBand = nHeight
                .nPXHeightSlider = nHeight2
                .nOffsetX_TopBottomClicked = nOffsetX_Clicked
                .nOffsetY_TopBottomClicked = nOffsetY_Clicked

                ' Pixel corners become normalised coordinates shifted by half a texel, so sampling
                ' lands on the texel centre. With TEXTURESIZE 256, nTU1 = 10 gives (10 + 0.5) /
                ' 256 = 0.041015625.
                .mfTU1 = (nTU1 + 0.5F) / nBitmapSize
                .mfTV1 = (nTV1 + 0.5F) / nBitmapSize
                .mfTU2 = (nTU2 + 0.5F) / nBitmapSize
                .mfTV2 = (nTV2 + 0.5F) / nBitmapSize
                .mfTU3 = (nTU3 + 0.5F) / nBitmapSize
                .mfTV3 = (nTV3 + 0.5F) / nBitmapSize
                .mfTU4 = (nTU4 + 0.5F) / nBitmapSize
                .mfTV4 = (nTV4 + 0.5F) / nBitmapSize
            End With
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Valid indices run from 0 to 22, the upper bound of gaoTexture. If the filter catches an
    ''' exception, the property returns Nothing.
    ''' </summary>
    Public ReadOnly Property Textures(ByVal nIndex As Short) As CTexturedSquare
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return gaoTexture(nIndex)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack, False)
            End Try

        End Get
    End Property
End Class
