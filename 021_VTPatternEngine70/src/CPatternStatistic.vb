Option Strict On
Option Explicit On

''' <summary>
''' When one pattern was last analyzed on a symbol, and the date of the last bar it analyzed.
''' </summary>
Friend Class CPatternStatistic
    Private msPatternName As String
    Private mdLastBarDate As Date
    Private mdLastAnalyzed As Date

    Public Sub New(ByVal sPatternName As String, ByVal dLastBarDate As Date, ByVal dLastAnalyzed As Date)
        msPatternName = sPatternName
        mdLastBarDate = dLastBarDate
        mdLastAnalyzed = dLastAnalyzed
    End Sub

    Public Property LastBarDate() As Date
        Get
            Return mdLastBarDate
        End Get
        Set(ByVal dValue As Date)
            mdLastBarDate = dValue
        End Set
    End Property

    Public Property LastAnalyzed() As Date
        Get
            Return mdLastAnalyzed
        End Get
        Set(ByVal dValue As Date)
            mdLastAnalyzed = dValue
        End Set
    End Property
End Class
