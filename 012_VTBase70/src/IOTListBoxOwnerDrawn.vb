' Declares a COM-visible contract for an owner-drawn list box that is filled one row at a time.
' Each row is either plain text, one or two text columns with optional font style, size, font and
' colour, or a non-text row chosen from the nested enumeration.
Imports System.Drawing
Imports System.Runtime.InteropServices

<Guid("78C50F28-65A4-4840-8E38-917371B2CA70")> Public Interface IOTListBoxOwnerDrawn

    ''' <summary>
    ''' The values 0 to 3 are explicit so callers on both sides of the COM boundary pass the same
    ''' integers, and Add(nType) takes one of them in place of text.
    ''' </summary>
    <Guid("49DB18E0-DAF3-4DD7-9832-DD1BAF2C1B0B")> Enum enuOwnerDrawn
        enuText = 0
        enuLine = 1
        enuEmpty = 2
        enuEmptyHalf = 3
    End Enum

    Sub Clear()
    Sub BeginUpdate()
    Sub EndUpdate()
    Sub Add(ByVal nType As enuOwnerDrawn)
    Sub Add(ByVal sText As String)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As FontStyle, ByVal oColor As Color)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As FontStyle, ByVal fFontSize As Single, ByVal oColor As Color)
    Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal oFont As Font, ByVal oColor As Color)

End Interface
