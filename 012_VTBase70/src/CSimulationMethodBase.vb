Option Strict Off
Option Explicit On

''' <summary>
''' A way of sizing trades that the equity runs simulate (a percent of the equity, a fixed amount,
''' a fixed number of units): its name, whether it is used, its parameters (an optimization of the
''' runs may set them) and the amount it puts in one trade.
''' </summary>
Public MustInherit Class CSimulationMethodBase

    Private ReadOnly mafParameters() As Single

    Protected Sub New(ByVal nNumParameters As Integer)
        ReDim mafParameters(nNumParameters - 1)
    End Sub

    Public MustOverride ReadOnly Property Name() As String

    Public Property Enabled() As Boolean = True

    Public ReadOnly Property NumParameters() As Integer
        Get
            Return mafParameters.Length
        End Get
    End Property

    Public Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParameters(nIndex)
        End Get
        Set(ByVal Value As Single)
            mafParameters(nIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' The amount, in the account's currency, one trade is given out of the equity dEquity at the
    ''' leverage dLeverage (1 without); dUnitValue is what one unit of the trade ties up.
    ''' </summary>
    Public MustOverride Function TradeAmount(ByVal dEquity As Double, ByVal dLeverage As Double, ByVal dUnitValue As Double) As Double

End Class
