' Trade cost settings: an enuCalculationMethod, Net or Percent, beside Single slippage, entry and
' exit commission values.
Imports System.Runtime.InteropServices

<Guid("F14D96B8-064F-4C00-ADCD-7A7CE4009CD5")> _
Public Structure TypeTradeCommissions
    Public nCalculationMethod As enuCalculationMethod
    Public fSlippage As Single
    Public fEntryCommission As Single
    Public fExitCommission As Single
End Structure
