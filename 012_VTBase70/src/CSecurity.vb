Option Strict Off
Option Explicit On

''' <summary>
''' The licence check of the program's modules. No licence can be registered here, so every
''' module asked about is refused: real-time data, the options module and the pair trader count
''' as not authorized.
''' </summary>
Public Class CSecurity

    Public ReadOnly Property AuthorizedRT() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property AuthorizedOptionsModule() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property AuthorizedPairTrader() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
