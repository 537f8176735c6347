' Two-dimensional point with Double X and Y coordinates, given a Guid for COM.
Imports System.Runtime.InteropServices

<Guid("AB47B3EE-8B69-412D-BFE9-98DCC9943C32")> _
Public Structure TypePoint
    Public dX As Double
    Public dY As Double
End Structure
