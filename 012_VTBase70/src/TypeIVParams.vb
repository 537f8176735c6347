''' <summary>
''' Groups five named Single values, IVA to IVE, with a sixth, IVAvg.
''' </summary>
Public Structure TypeIVParams
    Public IVA As Single
    Public IVB As Single
    Public IVC As Single
    Public IVD As Single
    Public IVE As Single
    Public IVAvg As Single '20060124
End Structure
