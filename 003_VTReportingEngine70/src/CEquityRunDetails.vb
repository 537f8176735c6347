Option Strict On
Option Explicit On

''' <summary>
''' Result of one equity run: where the equity ended, its deepest fall from a peak, and the
''' state a trade-size estimate works from.
''' </summary>
Public Class CEquityRunDetails

    ''' <summary>
    ''' Parameter values an optimization found for a simulation method; Nothing when none.
    ''' </summary>
    Public Structure TypeOptimizedParams
        Public afValues() As Single
    End Structure

    Public tOptimizedParams As TypeOptimizedParams
    Public dCurrentEquity As Double
    ''' <summary>
    ''' Largest drop of the equity from its highest value so far, in currency.
    ''' </summary>
    Public dMaxDrawdown As Double
    Public dMargin As Double
    Public dABSInvested As Double
    Public bConstraintsMet As Boolean
End Class
