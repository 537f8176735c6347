Option Strict Off
Option Explicit On

''' <summary>
''' The base of a picture device that draws with GDI+ (an IOTPicture): such a device can put one
''' of its buffers on the screen at once, without a Refresh of the whole picture. The chart draws
''' its data-values window that way on such a device, and with BufferDrawing off on any other.
''' </summary>
Public MustInherit Class CGDIPlus

    ''' <summary>
    ''' Puts the buffer lHandle on the screen now.
    ''' </summary>
    Public MustOverride Sub RenderBuffer(ByVal lHandle As Integer)

End Class
