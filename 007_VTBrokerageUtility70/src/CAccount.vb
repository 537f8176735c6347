Option Strict Off
Option Explicit On

Imports System.IO
Imports VTBase70

''' <summary>
''' An account of a broker client: its name and number, cash, equity and buying power, the value of
''' its positions, its settings and its deposits, withdrawals and fees.
''' </summary>
Public Class CAccount
    Implements IAccount

    ''' <summary>
    ''' The account's deposits, withdrawals and fees in the order they were added. The index taken
    ''' by Transaction, EditTransaction and DeleteTransaction is a 0-based position in this list, so
    ''' deleting entry 1 of 3 moves the former entry 2 to position 1.
    ''' </summary>
    Private ReadOnly matTransactions As New Generic.List(Of IAccount.TypeAccountTransaction)

    Public Property AccountName() As String Implements IAccount.AccountName
    Public Property AccountNumber() As String Implements IAccount.AccountNumber
    Public Property AccountType() As IAccount.enuAccountType Implements IAccount.AccountType
    Public Property DefaultAccount() As Boolean Implements IAccount.DefaultAccount
    Public Property Bank() As String Implements IAccount.Bank
    Public Property Branch() As String Implements IAccount.Branch
    Public Property Credit() As Double Implements IAccount.Credit
    Public Property CurrentBP() As Double Implements IAccount.CurrentBP
    Public Property CurrentCash() As Double Implements IAccount.CurrentCash
    Public Property CurrentEquity() As Double Implements IAccount.CurrentEquity
    Public Property LongPositionsValue() As Double Implements IAccount.LongPositionsValue
    Public Property ShortPositionsValue() As Double Implements IAccount.ShortPositionsValue
    Public Property TotalPositionsValue() As Double Implements IAccount.TotalPositionsValue
    Public Property CurrentExcess() As Double Implements IAccount.CurrentExcess
    Public Property CustomerInfo() As String Implements IAccount.CustomerInfo
    Public Property Loaded() As Boolean Implements IAccount.Loaded
    Public Property RealizedPL() As Double Implements IAccount.RealizedPL
    Public Property RequireNotificationConfirmation() As Boolean Implements IAccount.RequireNotificationConfirmation
    Public Property Margin() As Double Implements IAccount.Margin
    Public Property MorningBP() As Double Implements IAccount.MorningBP
    Public Property MorningCash() As Double Implements IAccount.MorningCash
    Public Property MorningEquity() As Double Implements IAccount.MorningEquity
    Public Property MorningExcess() As Double Implements IAccount.MorningExcess
    Public Property MorningOvernightBP() As Double Implements IAccount.MorningOvernightBP
    Public Property OpeningBalance() As Double Implements IAccount.OpeningBalance
    Public Property QuantityToday() As Single Implements IAccount.QuantityToday
    Public Property TaxType() As IAccount.enuTaxType Implements IAccount.TaxType
    Public Property TradesToday() As Integer Implements IAccount.TradesToday
    Public Property PermedForEquities() As Boolean Implements IAccount.PermedForEquities
    Public Property PermedForFutures() As Boolean Implements IAccount.PermedForFutures
    Public Property PermedForForex() As Boolean Implements IAccount.PermedForForex
    Public Property PermedForOptions() As Boolean Implements IAccount.PermedForOptions
    Public Property Commissions() As ICommissions Implements IAccount.Commissions

    Public ReadOnly Property NumTransactions() As Integer Implements IAccount.NumTransactions
        Get
            Return matTransactions.Count
        End Get
    End Property

    ''' <summary>
    ''' The index runs from 0 to NumTransactions - 1. Any other index makes the list throw.
    ''' </summary>
    Default Public ReadOnly Property Transaction(ByVal nIndex As Integer) As IAccount.TypeAccountTransaction Implements IAccount.Transaction
        Get
            Return matTransactions(nIndex)
        End Get
    End Property

    Public ReadOnly Property Transactions() As IAccount.TypeAccountTransaction() Implements IAccount.Transactions
        Get
            ' ToArray returns a new array on each call, so adding to or removing from the returned
            ' array leaves the account's list as it was.
            Return matTransactions.ToArray
        End Get
    End Property

    ''' <summary>
    ''' AddTransaction, EditTransaction and FromBinary all build their entries here, so each entry
    ''' gets exactly these four fields.
    ''' </summary>
    Private Shared Function MakeTransaction(ByVal dTransDate As Date, ByVal nTransType As IAccount.enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String) As IAccount.TypeAccountTransaction
        Dim tTransaction As IAccount.TypeAccountTransaction
        tTransaction.dTransDate = dTransDate
        tTransaction.nTransType = nTransType
        tTransaction.dAmount = dAmount
        tTransaction.sMemo = sMemo
        Return tTransaction
    End Function

    Public Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As IAccount.enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String) Implements IAccount.AddTransaction
        matTransactions.Add(MakeTransaction(dTransDate, nTransType, dAmount, sMemo))
    End Sub

    Public Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As IAccount.enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String) Implements IAccount.EditTransaction
        ' Replaces the whole entry at that position and keeps its place in the order.
        matTransactions(nTransactionNumber) = MakeTransaction(dTransDate, nTransType, dAmount, sMemo)
    End Sub

    Public Sub DeleteTransaction(ByVal nTransactionNumber As Integer) Implements IAccount.DeleteTransaction
        matTransactions.RemoveAt(nTransactionNumber)
    End Sub

    Public Sub ClearTransactions() Implements IAccount.ClearTransactions
        matTransactions.Clear()
    End Sub

    ''' <summary>
    ''' Accounts order by name; 0 is the same account.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        ' A value that is not an IAccount, including Nothing, gives -1, so this account sorts
        ' before it.
        Dim oOther As IAccount = TryCast(oObject, IAccount)
        If oOther Is Nothing Then Return -1
        ' Names are compared ordinally without regard to case. "alpha" against "ALPHA" gives 0,
        ' and "Alpha" against "beta" gives a negative number.
        Return String.Compare(AccountName, oOther.AccountName, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function Clone() As IAccount Implements IAccount.Clone
        ' The clone is filled through CopyProperties, so it gets its own transaction list, and
        ' later adds or deletes on either account do not reach the other.
        Dim oClone As New CAccount
        oClone.CopyProperties(Me)
        Return oClone
    End Function

    ''' <summary>
    ''' Takes the source's properties and transactions.
    ''' </summary>
    Public Sub CopyProperties(ByVal oAccountSource As IAccount) Implements IAccount.CopyProperties
        ' Reflection over IAccount's own properties means a new writable IAccount property is
        ' copied without any change here. Read-only members such as NumTransactions and
        ' Transactions are skipped, and so is the indexed Transaction property.
        For Each oProperty As Reflection.PropertyInfo In GetType(IAccount).GetProperties
            If oProperty.CanWrite AndAlso oProperty.GetIndexParameters.Length = 0 Then oProperty.SetValue(Me, oProperty.GetValue(oAccountSource))
        Next oProperty
        ' The list is cleared first, so the copy replaces this account's transactions instead of
        ' appending to them.
        matTransactions.Clear()
        matTransactions.AddRange(oAccountSource.Transactions)
    End Sub

    ''' <summary>
    ''' Writes the account's name, number, kind, amounts and transactions (not its commissions).
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As BinaryWriter) Implements IAccount.ToBinary
        ' BinaryWriter.Write(String) rejects Nothing, so a missing name is written as an empty
        ' string. After FromBinary, such a name therefore reads back as "" and not Nothing.
        oWriter.Write(If(AccountName, String.Empty))
        oWriter.Write(If(AccountNumber, String.Empty))
        oWriter.Write(CInt(AccountType))
        oWriter.Write(CInt(TaxType))
        oWriter.Write(DefaultAccount)
        ' Only these eight amounts are written, in this fixed order. FromBinary does not set the
        ' morning figures, credit, excess and the other amounts, so they keep whatever the reading
        ' account already held.
        For Each dValue As Double In New Double() {Margin, CurrentCash, CurrentEquity, CurrentBP, LongPositionsValue, ShortPositionsValue, RealizedPL, OpeningBalance}
            oWriter.Write(dValue)
        Next dValue
        ' The count goes ahead of the entries so that FromBinary knows how many entries to read.
        oWriter.Write(matTransactions.Count)
        For Each tTransaction As IAccount.TypeAccountTransaction In matTransactions
            ' Date.ToBinary packs the ticks and the Kind into one Int64, which Date.FromBinary
            ' restores.
            oWriter.Write(tTransaction.dTransDate.ToBinary)
            oWriter.Write(CInt(tTransaction.nTransType))
            oWriter.Write(tTransaction.dAmount)
            oWriter.Write(If(tTransaction.sMemo, String.Empty))
        Next tTransaction
    End Sub

    ''' <summary>
    ''' The reads must match ToBinary field for field and in the same order. A field added to one
    ''' method without the other shifts every later read and corrupts the account.
    ''' </summary>
    Public Sub FromBinary(ByVal oReader As BinaryReader) Implements IAccount.FromBinary
        AccountName = oReader.ReadString()
        AccountNumber = oReader.ReadString()
        AccountType = CType(oReader.ReadInt32(), IAccount.enuAccountType)
        TaxType = CType(oReader.ReadInt32(), IAccount.enuTaxType)
        DefaultAccount = oReader.ReadBoolean()
        Margin = oReader.ReadDouble()
        CurrentCash = oReader.ReadDouble()
        CurrentEquity = oReader.ReadDouble()
        CurrentBP = oReader.ReadDouble()
        LongPositionsValue = oReader.ReadDouble()
        ShortPositionsValue = oReader.ReadDouble()
        RealizedPL = oReader.ReadDouble()
        OpeningBalance = oReader.ReadDouble()
        matTransactions.Clear()
        ' The count is read once, when the loop starts. A count of 0 reads no entries and leaves
        ' the list empty.
        For j As Integer = 1 To oReader.ReadInt32()
            ' Visual Basic evaluates the arguments from left to right, so the reads follow the
            ' written order: date, type, amount, memo.
            matTransactions.Add(MakeTransaction(Date.FromBinary(oReader.ReadInt64()), CType(oReader.ReadInt32(), IAccount.enuTransactionType), oReader.ReadDouble(), oReader.ReadString()))
        Next j
    End Sub

End Class
