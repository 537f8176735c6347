' Enumerations nested in IOption for option side, expiration month, exercise style and underlyer
' kind; every member carries an explicit value.
Option Strict Off
Option Explicit On


#Region "OptionType interface"
Partial Public Interface IOption

    Enum enuCallPut

        enuCall = 1
        enuPut = 2

    End Enum

    Enum enuExpiration

        ''' <summary>
        ''' Months are zero-based: March is 2, so a calendar month number maps here by subtracting
        ''' one.
        ''' </summary>
        enuJanuary = 0
        enuFebruary = 1
        enuMarch = 2
        enuApril = 3
        enuMay = 4
        enuJune = 5
        enuJuly = 6
        enuAugust = 7
        enuSeptember = 8
        enuOctober = 9
        enuNovember = 10
        enuDecember = 11

    End Enum

    Enum enuOptionType

        enuAMER_OPT = 0
        enuEURO_OPT = 1

    End Enum

    Enum enuLabelUnderlyerType

        enuSPOT = 1
        enuFORWARD = 2
        enuFUTURE = 3
        enuCSPOT = 4  ' composite spot option type

    End Enum

End Interface

#End Region
