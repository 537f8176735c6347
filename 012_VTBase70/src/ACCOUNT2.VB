Imports System.IO
Imports System.Runtime.InteropServices

<Guid("0F077BFC-FB8D-4DD0-9D20-DE1FF5106C6E")> _
Public Interface IAccount
    Inherits IComparable


    <Guid("E790CB1D-AF44-485A-ACD1-56680E671678")> _
    Enum enuAccountType
        enuCash = 1
        enuMargin = 2
        enuGame = 3
    End Enum

    <Guid("BD5D6DD8-632A-4E32-A7EE-A1CA1C59EFF8")> _
    Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
        enuTaxExempt = 4
    End Enum

    <Guid("EC1E3317-A846-4F60-923D-0515B9801D6A")> _
    Enum enuTransactionType
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
    End Enum

    <Guid("B4224CEC-3B32-4B03-A091-F225C2E106B0")> _
    Structure TypeAccountTransaction
        Dim dTransDate As Date
        Dim nTransType As enuTransactionType
        Dim dAmount As Double
        <MarshalAs(UnmanagedType.BStr)> Dim sMemo As String
    End Structure

    Function Clone() As IAccount
    Sub CopyProperties(ByVal oAccountSource As IAccount)
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Property AccountName() As String
    Property AccountNumber() As String
    Property AccountType() As enuAccountType
    Property DefaultAccount() As Boolean
    Property Bank() As String
    Property Branch() As String
    Property Credit() As Double
    Property CurrentBP() As Double
    Property CurrentCash() As Double
    Property CurrentEquity() As Double
    Property LongPositionsValue() As Double
    Property ShortPositionsValue() As Double
    Property TotalPositionsValue() As Double
    Property CurrentExcess() As Double
    Property CustomerInfo() As String
    Property Loaded() As Boolean
    Property RealizedPL() As Double
    Property RequireNotificationConfirmation() As Boolean
    Property Margin() As Double
    Property MorningBP() As Double
    Property MorningCash() As Double
    Property MorningEquity() As Double
    Property MorningExcess() As Double
    Property MorningOvernightBP() As Double
    Property OpeningBalance() As Double
    Property QuantityToday() As Single
    Property TaxType() As enuTaxType
    Property TradesToday() As Integer

    Property PermedForEquities() As Boolean
    Property PermedForFutures() As Boolean
    Property PermedForForex() As Boolean
    Property PermedForOptions() As Boolean

    Property Commissions() As ICommissions

    ReadOnly Property NumTransactions() As Integer
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()

    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()

End Interface

<Guid("95D6AD4D-6A3B-4B87-B8E8-B28F3974268B")> _
Public Interface IAccountCollection
    Sub ClearAccounts()
    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Default Property Account(ByVal sAccountName As String) As IAccount
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property Accounts() As List(Of IAccount)
    ReadOnly Property NumAccounts() As Integer
End Interface
