Imports System.Runtime.InteropServices

<Guid("F8D46C68-8FF5-45CB-A6CF-7F01DDCBE55F")> _
Public Structure TypeOptionCurvesInfo 'Note: Should be synchronized with corresponding ("Transaction")version of the structure.
    ''' <summary>
    ''' Copying the structure shares the positions array rather than cloning it.
    ''' </summary>
    Public aoPositions() As CPositionInfo    'A list of positions to calculate each curve
    Public fStockPrice As Single             'A stock price to overwrite the last and used as starting point of the extrapolation
    Public fPositionValueAtEntry As Single   'Every curve must start from the same point ( = position value at entry)
    Public dStartDate As Date                'Date at which to start the curve calculation
    Public dEndDate As Date                  'Date at which to finish the curve calculation
    Public bDirty As Boolean                 'Flag set to provoke the calculation of the curves by the chart
    Public fCommissionPerContract As Single  'Total commissions per single contract
    ''' <summary>
    ''' Each fixed level has its own Draw flag, which is set separately from the value.
    ''' </summary>
    Public bDrawFixedLoss As Boolean
    Public fFixedLoss As Single
    Public bDrawFixedProfit As Boolean
    Public fFixedProfit As Single
End Structure
