Option Strict On
Option Explicit On

''' <summary>
''' A percent (parameter 0) of the equity in each trade, at the leverage.
''' </summary>
Friend Class CPercentOfEquityMethod
    Inherits CSimulationMethodBase

    Friend Sub New()
        MyBase.New(1)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "PercentOfEquity"
        End Get
    End Property

    Public Overrides Function TradeAmount(ByVal dEquity As Double, ByVal dLeverage As Double, ByVal dUnitValue As Double) As Double
        Return ParameterValue(0) / 100.0# * dEquity * dLeverage
    End Function

End Class

''' <summary>
''' The same amount (parameter 0) in each trade, at the leverage.
''' </summary>
Friend Class CFixedAmountMethod
    Inherits CSimulationMethodBase

    Friend Sub New()
        MyBase.New(1)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "FixedAmount"
        End Get
    End Property

    Public Overrides Function TradeAmount(ByVal dEquity As Double, ByVal dLeverage As Double, ByVal dUnitValue As Double) As Double
        Return ParameterValue(0) * dLeverage
    End Function

End Class

''' <summary>
''' The same number of units (parameter 0) in each trade, whatever the leverage.
''' </summary>
Friend Class CFixedTradeSizeMethod
    Inherits CSimulationMethodBase

    Friend Sub New()
        MyBase.New(1)
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "FixedTradeSize"
        End Get
    End Property

    Public Overrides Function TradeAmount(ByVal dEquity As Double, ByVal dLeverage As Double, ByVal dUnitValue As Double) As Double
        Return ParameterValue(0) * dUnitValue
    End Function

End Class
