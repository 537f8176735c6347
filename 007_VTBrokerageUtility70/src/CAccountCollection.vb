Option Strict Off
Option Explicit On

Imports VTBase70

''' <summary>
''' A broker client's accounts by name (in the order they came), one of them the default.
''' </summary>
Public Class CAccountCollection
    Implements IAccountCollection

    Private ReadOnly mcolAccounts As New Generic.List(Of IAccount)

    Private Function IndexOf(ByVal sAccountName As String) As Integer
        Return mcolAccounts.FindIndex(Function(o) String.Equals(o.AccountName, sAccountName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Sub ClearAccounts() Implements IAccountCollection.ClearAccounts
        mcolAccounts.Clear()
    End Sub

    Public Sub RemoveAccount(ByVal sAccountName As String) Implements IAccountCollection.RemoveAccount
        Dim nIndex As Integer = IndexOf(sAccountName)
        If nIndex >= 0 Then mcolAccounts.RemoveAt(nIndex)
    End Sub

    Public Function ContainsAccount(ByVal sAccountName As String) As Boolean Implements IAccountCollection.ContainsAccount
        Return IndexOf(sAccountName) >= 0
    End Function

    ''' <summary>
    ''' An account of a name there is already takes that one's place.
    ''' </summary>
    Public Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount) Implements IAccountCollection.AddAccount
        Dim nIndex As Integer = IndexOf(sAccountName)
        If nIndex >= 0 Then mcolAccounts(nIndex) = oAccount Else mcolAccounts.Add(oAccount)
    End Sub

    Public Function GetAccountNames(ByRef asAccountNames() As String) As Integer Implements IAccountCollection.GetAccountNames
        asAccountNames = mcolAccounts.Select(Function(o) o.AccountName).ToArray
        Return asAccountNames.Length
    End Function

    ''' <summary>
    ''' Nothing for a name there is none of.
    ''' </summary>
    Default Public Property Account(ByVal sAccountName As String) As IAccount Implements IAccountCollection.Account
        Get
            Dim nIndex As Integer = IndexOf(sAccountName)
            If nIndex >= 0 Then Return mcolAccounts(nIndex)
            Return Nothing
        End Get
        Set(ByVal Value As IAccount)
            AddAccount(sAccountName, Value)
        End Set
    End Property

    ''' <summary>
    ''' Makes the named account the default and the others not; False when there is none of that
    ''' name (the default stays as it was).
    ''' </summary>
    Public Function SetDefaultAccount(ByVal sAccountName As String) As Boolean Implements IAccountCollection.SetDefaultAccount
        If Not ContainsAccount(sAccountName) Then Return False
        For Each oAccount As IAccount In mcolAccounts
            oAccount.DefaultAccount = String.Equals(oAccount.AccountName, sAccountName, StringComparison.OrdinalIgnoreCase)
        Next oAccount
        Return True
    End Function

    Public ReadOnly Property DefaultAccount() As IAccount Implements IAccountCollection.DefaultAccount
        Get
            Return mcolAccounts.FirstOrDefault(Function(o) o.DefaultAccount)
        End Get
    End Property

    Public ReadOnly Property Accounts() As Generic.List(Of IAccount) Implements IAccountCollection.Accounts
        Get
            Return New Generic.List(Of IAccount)(mcolAccounts)
        End Get
    End Property

    Public ReadOnly Property NumAccounts() As Integer Implements IAccountCollection.NumAccounts
        Get
            Return mcolAccounts.Count
        End Get
    End Property

End Class
