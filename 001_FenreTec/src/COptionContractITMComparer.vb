Option Strict On
Option Explicit On

''' <summary>
''' Orders option contracts (IOptionContract) by expiration date, then from the deepest in the
''' money at the stock price to the farthest out of it: calls by rising strike, puts by falling
''' strike.
''' </summary>
Public Class COptionContractITMComparer
    Implements IComparer

    Private ReadOnly mfStock As Single

    Public Sub New(ByVal fStock As Single)
        mfStock = fStock
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim oX As IOption = DirectCast(x, IOptionContract).Contract
        Dim oY As IOption = DirectCast(y, IOptionContract).Contract
        Dim nResult As Integer = oX.ExpirationDate.CompareTo(oY.ExpirationDate)

        If nResult = 0 Then nResult = InTheMoney(oY).CompareTo(InTheMoney(oX))
        Return nResult
    End Function

    ''' <summary>
    ''' How far the option is in the money; negative out of it.
    ''' </summary>
    Private Function InTheMoney(ByVal oOption As IOption) As Single
        If oOption.Call Then Return mfStock - oOption.StrikePrice
        Return oOption.StrikePrice - mfStock
    End Function

End Class
