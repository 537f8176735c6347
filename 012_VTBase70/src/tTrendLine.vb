''' <summary>
''' nValid and nStopValid treat 0 as valid, so a zero-initialized tTrendLine reads as valid
''' until a field is set to -1.
''' </summary>
<System.Runtime.InteropServices.Guid("A3A71A34-CF27-4879-B8E2-A7D76B7A1A30")> _
Public Structure tTrendLine
    Dim fSlope As Single            'Slope of trendline
    Dim fIntercept As Single        'Intercept of trendline
    Dim nStart As Integer           'Index Start of trendline
    Dim nBroken As Integer          'Index of Price Close under, or above, trenldine depending on direction
    Dim nStop As Integer            'Index of stop.
    Dim nStopValid As Integer       'Indicates whether Trendline Stop is valid. 0 is can be used, -1 if cannot.
    Dim nValid As Integer           'Indicates  whether trendline is valid. 0  is valid, -1 if not valid.
End Structure
