Option Strict On
Option Explicit On

''' <summary>
''' Settings of an equity run, as the profile's "EquityParameters" INI section keeps them.
''' </summary>
Public Class CEquityParameters
    ''' <summary>
    ''' Capital the equity curve starts from.
    ''' </summary>
    Public dblStartingBalance As Double
End Class
