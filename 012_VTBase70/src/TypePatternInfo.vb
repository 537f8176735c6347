' Describes one pattern by its name and short name, with its direction, enuPatternPower strength
' and date.
Imports System.Runtime.InteropServices

<Guid("7B427C35-9E32-4D0E-8593-24F72074CEC6")> _
Public Structure TypePatternInfo
    Public sPattern As String 'Pattern name
    Public sShortName As String
    Public nDirection As enuPatternDirection
    Public nStrength As enuPatternPower
    Public dDate As Date
End Structure
