Option Strict Off
Option Explicit On

Public Module modUtility

    ''' <summary>
    ''' IIf typed by its two values.
    ''' </summary>
    Public Function TIIf(Of T)(ByVal bExpression As Boolean, ByVal oTruePart As T, ByVal oFalsePart As T) As T
        If bExpression Then
            Return oTruePart
        End If
        Return oFalsePart
    End Function

End Module
