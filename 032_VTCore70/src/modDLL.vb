' Declares four user32 window functions through their ANSI ("A") entry points, with window handles
' typed as 32-bit Integer. It also supplies the index constants those calls take. GWW_HWNDPARENT
' goes to SetWindowLong/GetWindowLong, and the SM_ values go to GetSystemMetrics to read frame,
' border, caption, menu and scrollbar sizes.
Option Strict Off
Option Explicit On

Public Module modDLL

    ''' <summary>
    ''' Index -8 given to SetWindowLong replaces the window's owner/parent handle stored in the
    ''' window's data, rather than a style value.
    ''' </summary>
    Public Const GWW_HWNDPARENT As Integer = -8

    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal wNewWord As Integer) As Integer
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As Integer, ByVal nIndex As Integer) As Integer
    Public Declare Function SetParent Lib "user32" Alias "SetParent" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Public Declare Function GetSystemMetrics Lib "user32" Alias "GetSystemMetrics" (ByVal nIndex As Integer) As Integer

    Public Const SM_CXVSCROLL As Integer = 2
    Public Const SM_CYHSCROLL As Integer = 3
    Public Const SM_CXDLGFRAME As Integer = 7
    Public Const SM_CYDLGFRAME As Integer = 8
    Public Const SM_CYCAPTION As Integer = 4
    ''' <summary>
    ''' Shares index 8 with SM_CYDLGFRAME, so both names return the same metric.
    ''' </summary>
    Public Const SM_CYFIXEDFRAME As Integer = 8
    Public Const SM_CXBORDER As Integer = 5
    Public Const SM_CYBORDER As Integer = 6
    Public Const SM_CYMENU As Integer = 15
    Public Const SM_CXFRAME As Integer = 32
    Public Const SM_CYFRAME As Integer = 33
End Module
