Option Strict On
Option Explicit On

''' <summary>
''' Orders option contracts (IOptionContract) by expiration date, then by rising strike.
''' </summary>
Public Class COptionContractDateStrikeComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim oX As IOption = DirectCast(x, IOptionContract).Contract
        Dim oY As IOption = DirectCast(y, IOptionContract).Contract
        Dim nResult As Integer = oX.ExpirationDate.CompareTo(oY.ExpirationDate)

        If nResult = 0 Then nResult = oX.StrikePrice.CompareTo(oY.StrikePrice)
        Return nResult
    End Function

End Class
