Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports VTBase70
Imports VTBrokerageUI70
Imports Xunit

''' <summary>
''' Tests of the broker manager window's order, position and account lists, of the test alert shown
''' through the core, and of broker settings read from and saved to the brokerage database.
''' </summary>
Public Class BrokerageTests

    ''' <summary>
    ''' A broker client's account, order or position (their classes come with the broker
    ''' clients): an object of interface T whose properties give the values named here and keep
    ''' what is set on them; any other property gives its type's empty value.
    ''' </summary>
    Private Class CBrokerObject
        Inherits RealProxy

        ''' <summary>
        ''' Property values keyed by the property name without its get_ or set_ prefix, so a value
        ''' set through the proxy is what later reads of that property return.
        ''' </summary>
        Private ReadOnly mcolValues As New Dictionary(Of String, Object)

        ''' <summary>
        ''' aoValues holds alternating name and value pairs and must have an even length; for
        ''' example ("AccountName", "Test") stores "Test" under "AccountName". With an odd length,
        ''' aoValues(n + 1) reads past the end and throws.
        ''' </summary>
        Private Sub New(ByVal oType As Type, ByVal aoValues() As Object)
            MyBase.New(oType)
            For n As Integer = 0 To aoValues.Length - 1 Step 2
                mcolValues(CStr(aoValues(n))) = aoValues(n + 1)
            Next
        End Sub

        ''' <summary>
        ''' Returns the transparent proxy cast to the interface T, so every member call on the
        ''' result is routed to Invoke below.
        ''' </summary>
        Public Shared Function Make(Of T)(ByVal ParamArray aoValues() As Object) As T
            Return CType(New CBrokerObject(GetType(T), aoValues).GetTransparentProxy(), T)
        End Function

        Public Overrides Function Invoke(ByVal oMessage As IMessage) As IMessage
            Dim oCall As IMethodCallMessage = CType(oMessage, IMethodCallMessage)
            ' The return type is needed so that an unknown value-type property can get a default
            ' instance.
            Dim oReturnType As Type = CType(oCall.MethodBase, Reflection.MethodInfo).ReturnType
            Dim oValue As Object = Nothing

            ' For a setter, the key is the name after "set_" and the value is the last
            ' in-argument; for example, set_Memo("x") stores "x" under "Memo".
            If oCall.MethodName.StartsWith("set_") Then
                mcolValues(oCall.MethodName.Substring(4)) = oCall.InArgs(oCall.InArgCount - 1)
            ElseIf Not mcolValues.TryGetValue(oCall.MethodName.Replace("get_", ""), oValue) AndAlso oReturnType.IsValueType AndAlso oReturnType IsNot GetType(Void) Then
                oValue = Activator.CreateInstance(oReturnType)
            End If
            ' No out-arguments are returned; the call context is passed back along with the value.
            Return New ReturnMessage(oValue, Nothing, 0, oCall.LogicalCallContext, oCall)
        End Function

    End Class

    ''' <summary>
    ''' The grid must be bound to a DataView, or the CType throws; the row count is the view's
    ''' count.
    ''' </summary>
    Private Shared Function Rows(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid) As Integer
        Return CType(oGrid.DataSource, DataView).Count
    End Function

    <Fact>
    Public Sub OrderAccountAndPositionEventsReachTheBrokerWindowsLists()
        Dim oAccount As IAccount = CBrokerObject.Make(Of IAccount)("AccountName", "Test")
        ' Accounts, DefaultAccount and Account all give the same "Test" account, so Initialize
        ' sees that one account.
        Dim colAccounts As IAccountCollection = CBrokerObject.Make(Of IAccountCollection)("Accounts", New List(Of IAccount) From {oAccount}, "DefaultAccount", oAccount, "Account", oAccount)
        ' The order and the position carry the account name "Test", which ties them to the account
        ' removed further on.
        Dim oOrder As IOrder = CBrokerObject.Make(Of IOrder)("AccountName", "Test", "OrderNumber", "1", "Token", "T1", "Symbol", "MSFT", "Country", "US", "Exchange", "NASDAQ")
        Dim oPosition As IPosition = CBrokerObject.Make(Of IPosition)("AccountName", "Test", "Symbol", "MSFT", "Country", "US", "Exchange", "NASDAQ",
                                                                      "ManagerID", "M1", "Memo", "", "Transactions", New IPosition.TypePositionTransaction() {})

        Using frmManager As New frmBrokerManager
            frmManager.Initialize(colAccounts, False, False, 0)
            ' The form itself implements the three notify interfaces; the test calls them as a
            ' broker client would.
            Dim oOrders As IOrderEventsNotify = frmManager
            Dim oPositions As IPositionEventsNotify = frmManager
            Dim oAccounts As IAccountEventsNotify = frmManager

            oOrders.OrderSubmitted(oOrder)
            oPositions.PositionAdded(oPosition)
            oPositions.PositionHistoryAdded(oPosition)
            oAccounts.AccountAdded(CBrokerObject.Make(Of IAccount)("AccountName", "Other"))
            Assert.Equal(1, Rows(frmManager.ctlOrders.tdbOpenOrders))
            Assert.Equal(1, Rows(frmManager.ctlPositions.tdbOpenPositions))
            Assert.Equal(1, Rows(frmManager.ctlHistory.tdbHistPositions))
            ' The combo lists the accounts in the order they came: "Test" from Initialize, then
            ' "Other" from AccountAdded.
            Assert.Equal({"Test", "Other"}, frmManager.cboAccounts.Items.Cast(Of String).ToArray)

            ' An executed order leaves the open orders, a closed position the open positions; a
            ' removed account takes its rows with it.
            oOrders.OrderExecuted(oOrder)
            oPositions.PositionRemoved(oPosition)
            Assert.Equal(0, Rows(frmManager.ctlOrders.tdbOpenOrders))
            Assert.Equal(0, Rows(frmManager.ctlPositions.tdbOpenPositions))
            ' The history row belongs to "Test", so removing that account empties the history grid
            ' while "Other" stays.
            oAccounts.AccountRemoved(oAccount)
            Assert.Equal(0, Rows(frmManager.ctlHistory.tdbHistPositions))
            Assert.Equal({"Other"}, frmManager.cboAccounts.Items.Cast(Of String).ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub TestAlertsShowsTheAlertWithItsCountdown()
        Dim frmAlertShown As frmAlert = Nothing
        Dim sLog As String = CoreTests.RunThroughCore(Sub(oCore)
                                                          oCore.mnuTestAlertsClick()
                                                          ' The last open frmAlert is the one the menu click
                                                          ' has just shown.
                                                          frmAlertShown = Application.OpenForms.OfType(Of frmAlert).Last
                                                      End Sub)

        ' The alert is not modal: the call came back with it open, counting down from 10 seconds.
        Assert.Equal("Test Alert", frmAlertShown.Text)
        Assert.True(frmAlertShown.Visible)
        Assert.True(frmAlertShown.lblElapsed.Visible)
        Assert.Equal("10", frmAlertShown.lblElapsed.Text)
        ' Closed so the alert does not stay among the open forms after the test.
        frmAlertShown.Close()
        Assert.DoesNotContain("Error", sLog)
    End Sub

    ''' <summary>
    ''' A broker saved with its credential encrypted, as the brokerage database keeps it, reads
    ''' back through the broker settings decrypted, with the connection columns the clients use
    ''' and the 60-second timeout in place of none.
    ''' </summary>
    <Fact>
    Public Sub BrokerSettingsReadBackWithDecryptedCredential()
        Using oSettings As New VTBrokerageEngine70.CBrokerSettings
            Using oDB As New VTUtility70.CADOConnection
                oDB.Open("Data Source=" & VTBrokerageUtility70.CDBUtils.BrokerageDBPath)
                ' Clearing the table leaves the row added here as the only broker, and so the only
                ' candidate for default.
                oDB.ExecuteNonQuery("Delete From [Brokers]")
                Dim dtBrokers As New DataTable("Brokers")
                ' The column names and types must match the Brokers table, since Update writes the
                ' rows through "Select * From [Brokers]".
                For Each sColumn As String In New String() {"Name", "Broker", "UserID", "Password", "Host", "ForexSpotCode", "ForexContributor"}
                    dtBrokers.Columns.Add(sColumn, GetType(String))
                Next
                dtBrokers.Columns.Add("Default", GetType(Boolean))
                For Each sColumn As String In New String() {"Timeout", "Port", "ClientID"}
                    dtBrokers.Columns.Add(sColumn, GetType(Integer))
                Next
                dtBrokers.Columns.Add("MaxLeverage", GetType(Double))
                ' Values in column order: the user ID and password are encrypted and then Base64
                ' encoded, as stored; Default is True; Timeout is 0; Port is 7496; ClientID is 3;
                ' MaxLeverage is 50.
                dtBrokers.Rows.Add("Broker A", "Elite", Convert.ToBase64String(VTBrokerageUtility70.modCommGlobal.EncryptTripleDES("trader")), _
                    Convert.ToBase64String(VTBrokerageUtility70.modCommGlobal.EncryptTripleDES("s3cret")), "localhost", "EUR", "ECB", True, 0, 7496, 3, 50.0)
                oDB.Update(dtBrokers, "Select * From [Brokers]")
            End Using

            Dim sUserID As String = "", sPassword As String = "", sHost As String = "", sSpot As String = "", sContributor As String = ""
            Dim nPort, nClientID, nTimeout As Integer
            Dim fMaxLeverage As Single
            ' GetBrokerInfo fills the ByRef arguments initialized above.
            oSettings.GetBrokerInfo("Broker A", sUserID, sPassword, sHost, nPort, nClientID, nTimeout, fMaxLeverage, sSpot, sContributor)
            Assert.Equal({"trader", "s3cret", "localhost", "EUR", "ECB"}, {sUserID, sPassword, sHost, sSpot, sContributor})
            ' A stored timeout of 0 reads back as 60.
            Assert.Equal({7496, 3, 60}, {nPort, nClientID, nTimeout})
            Assert.Equal(50.0F, fMaxLeverage)
            ' The Default column set to True makes "Broker A" the default broker.
            Assert.Equal("Broker A", oSettings.GetDefaultBroker())

            ' A save from the settings dialog whose write fails (a broker without a password)
            ' leaves the stored brokers in place.
            Dim dtEdited As DataTable
            Using oDB As New VTUtility70.CADOConnection
                oDB.Open("Data Source=" & VTBrokerageUtility70.CDBUtils.BrokerageDBPath)
                ' Reading back the saved table lets the edit start from the stored row.
                dtEdited = oDB.GetDataTable("Select * From [Brokers]", "Brokers")
            End Using
            dtEdited.Rows(0)("Password") = DBNull.Value
            ' SaveBrokers is a non-public instance method reached by reflection; an exception
            ' thrown inside MethodInfo.Invoke arrives wrapped in TargetInvocationException.
            Assert.Throws(Of Reflection.TargetInvocationException)(
                Function() GetType(VTBrokerageEngine70.CBrokerSettings).GetMethod("SaveBrokers", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oSettings, New Object() {dtEdited}))
            ' The default is still "Broker A", showing the failed save left the stored row in
            ' place.
            Assert.Equal("Broker A", oSettings.GetDefaultBroker())
        End Using
    End Sub

End Class
