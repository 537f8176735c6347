Option Strict On
Option Explicit On

Imports VTBase70
Imports System.Runtime.InteropServices

Public Class COrderSupport
	Implements IOrderSupport

	Private mcolAccounts As Specialized.StringCollection

	Private mcolMargin As SortedList
	Private mcolEquity As SortedList
	Private mcolBuyingPower As SortedList
	Private mcolAllocation As SortedList
	Private mcolStartingBalance As SortedList

	''' <summary>
	''' Creates the empty account collections and the per-symbol-type support table.
	''' </summary>
	Public Sub New()
		mcolAccounts = New Specialized.StringCollection
		mcolMargin = New SortedList
		mcolEquity = New SortedList
		mcolBuyingPower = New SortedList
		mcolAllocation = New SortedList
		mcolStartingBalance = New SortedList
		mcolOrderSupportInfo = New Dictionary(Of enuSymbolType, COrderSupportInfo)
	End Sub

	''' <summary>
	''' Add support for account specific info.
	''' </summary>
	''' <param name="sAccountName">Name of account to be supported.</param>
	''' <param name="dMargin">Margin level for account to be supported.</param>
	''' <param name="dCurrentEquity">Current equity in account to be supported.</param>
	''' <param name="dCurrentBuyingPower">Current buying power in account to be supported.</param>
	''' <param name="dStartingBalance">Starting balance for account to be supported.</param>
	''' <param name="dAllocated">Amount account funds have been allocated in live units.</param>
	Private Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double) Implements IOrderSupport.AddAccountSupport
           ' Duplicate names are ignored and the first values are kept. The Contains check also
           ' keeps the SortedList.Add calls below from throwing on a key that already exists.
           If mcolAccounts.Contains(sAccountName) = False Then
               ' All six collections must hold the same set of names. Every add and remove
               ' touches each of them, and the getters read the SortedLists by any name found
               ' here.
               mcolAccounts.Add(sAccountName)
               mcolMargin.Add(sAccountName, dMargin)
               mcolEquity.Add(sAccountName, dCurrentEquity)
               mcolBuyingPower.Add(sAccountName, dCurrentBuyingPower)
               mcolStartingBalance.Add(sAccountName, dStartingBalance)
               mcolAllocation.Add(sAccountName, dAllocated)
           End If
       End Sub

       ''' <summary>
       ''' Remove support for account specific info.
       ''' </summary>
       ''' <param name="sAccountName">Name of account to be removed.</param>
       Private Sub RemoveAccountSupport(ByVal sAccountName As String) Implements IOrderSupport.RemoveAccountSupport
           ' Removing a name that is not registered does nothing in any of the six collections.
           mcolAccounts.Remove(sAccountName)
           mcolMargin.Remove(sAccountName)
           mcolEquity.Remove(sAccountName)
           mcolBuyingPower.Remove(sAccountName)
           mcolStartingBalance.Remove(sAccountName)
           mcolAllocation.Remove(sAccountName)
       End Sub

       ''' <summary>
       ''' Get name of supported account by index.
       ''' </summary>
       ''' <param name="nIndex">Index into supported account collection.</param>
       ''' <returns>Name of account derived from input index.</returns>
       Private Function GetAccountName(ByVal nIndex As Integer) As String Implements IOrderSupport.GetAccountName
           ' The index follows the order in which accounts were added, not the sorted key order
           ' of the SortedLists.
           Return mcolAccounts(nIndex)
       End Function

       ''' <summary>
       ''' Gets the list of account names.
       ''' </summary>
       ''' <param name="asAccountNames">Account names to be returned in ByRef.</param>
       ''' <returns>Total number of account names.</returns>
       Private Function GetAccountNames(ByRef asAccountNames As String()) As Integer Implements IOrderSupport.GetAccountNames
           ' With no accounts the function returns 0 and leaves the caller's array as it was
           ' passed.
           If (mcolAccounts.Count > 0) Then
               ' The array is resized to exactly the account count before the names are copied
               ' in, so its length matches the return value.
               ReDim asAccountNames(mcolAccounts.Count - 1)
               mcolAccounts.CopyTo(asAccountNames, 0)
               Return mcolAccounts.Count
           End If

       End Function

       ''' <summary>
       ''' Get account specific info.
       ''' </summary>
       ''' <param name="sAccountName">Name of account.</param>
       ''' <param name="dMargin">Margin of account in ByRef.</param>
       ''' <param name="dCurrentEquity">Current equity of account in ByRef.</param>
       ''' <param name="dCurrentBuyingPower">Current buying power of account in ByRef.</param>
       ''' <param name="dStartingBalance">Starting balance of account in ByRef.</param>
       ''' <param name="dAllocated">Total account allocated dollars in ByRef.</param>
       Private Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double) Implements IOrderSupport.GetAccountSupport
           ' For an unknown account every ByRef value keeps whatever the caller passed in.
           If (mcolAccounts.Contains(sAccountName) = True) Then
               dMargin = CDbl(mcolMargin(sAccountName))
               dCurrentEquity = CDbl(mcolEquity(sAccountName))
               dCurrentBuyingPower = CDbl(mcolBuyingPower(sAccountName))
               dStartingBalance = CDbl(mcolStartingBalance(sAccountName))
               dAllocated = CDbl(mcolAllocation(sAccountName))
           End If

       End Sub

       ''' <summary>
       ''' Get account specific info by index.
       ''' </summary>
       ''' <param name="nIndex">Index of account.</param>
       ''' <param name="dMargin">Margin of account in ByRef.</param>
       ''' <param name="dCurrentEquity">Current equity of account in ByRef.</param>
       ''' <param name="dCurrentBuyingPower">Current buying power of account in ByRef.</param>
       ''' <param name="dStartingBalance">Starting balance of account in ByRef.</param>
       ''' <param name="dAllocated">Total account allocated dollars in ByRef.</param>
       Private Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double) Implements IOrderSupport.GetAccountSupportByIndex
           Dim sAccountName As String

           ' An index past the last account leaves the ByRef values untouched. A negative index
           ' is not caught here.
           If ((mcolAccounts.Count - 1) >= nIndex) Then
               ' The name is taken in insertion order and then used as the key into the sorted
               ' value lists.
               sAccountName = CStr(mcolAccounts(nIndex))
               dMargin = CDbl(mcolMargin(sAccountName))
               dCurrentEquity = CDbl(mcolEquity(sAccountName))
               dCurrentBuyingPower = CDbl(mcolBuyingPower(sAccountName))
               dStartingBalance = CDbl(mcolStartingBalance(sAccountName))
               dAllocated = CDbl(mcolAllocation(sAccountName))
           End If

       End Sub

       ''' <summary>
       ''' Is account supported.
       ''' </summary>
       ''' <param name="sAccountName">Name of account.</param>
       ''' <returns>Boolean indicating if account is supported.</returns>
       Private Function IsAccountSupported(ByVal sAccountName As String) As Boolean Implements IOrderSupport.IsAccountSupported
           Return mcolAccounts.Contains(sAccountName)
       End Function

#Region " Classes "

       ''' <summary>
       ''' Support details for one symbol type. OrderTypes keeps the insertion order used by the
       ''' index-based getters. Each dictionary holds exactly one entry for every type in that
       ''' list.
       ''' </summary>
       Private Class COrderSupportInfo
           Public OrderTypes As List(Of IOrder.enuOrderType)
           Public OrderActions As Dictionary(Of IOrder.enuOrderType, IOrder.enuOrderAction())
           Public OrderRoutes As Dictionary(Of IOrder.enuOrderType, String())
           Public OrderTIFs As Dictionary(Of IOrder.enuOrderType, IOrder.enuTimeInForce())
           Public OrderTimeTrigger As Dictionary(Of IOrder.enuOrderType, Boolean)

           Public Sub New()
               OrderTypes = New List(Of IOrder.enuOrderType)
               OrderActions = New Dictionary(Of IOrder.enuOrderType, IOrder.enuOrderAction())
               OrderRoutes = New Dictionary(Of IOrder.enuOrderType, String())
               OrderTIFs = New Dictionary(Of IOrder.enuOrderType, IOrder.enuTimeInForce())
               OrderTimeTrigger = New Dictionary(Of IOrder.enuOrderType, Boolean)
           End Sub
       End Class

#End Region

       ''' <summary>
       ''' Add support for an order type with its allowable actions and time in forces.
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="nOrderType">The order type.</param>
       ''' <param name="anOrderActions">Allowable actions for order type.</param>
       ''' <param name="asOrderRoutes">Allowable routes for order type.</param>
       ''' <param name="anOrderTIFs">Allowable time in forces for order type.</param>
       ''' <param name="bAllowTimeTrigger">Allow: time trigger, Gtc, Gtc72.</param>
       Private Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean) Implements IOrderSupport.AddOrderTypeSupport
           Dim oOrderSupportInfo As COrderSupportInfo

           ' The entry for a symbol type is created the first time one of its order types is
           ' added.
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               oOrderSupportInfo = mcolOrderSupportInfo(nSymbolType)
           Else
               oOrderSupportInfo = New COrderSupportInfo
               mcolOrderSupportInfo.Add(nSymbolType, oOrderSupportInfo)
           End If

           ' A second registration of the same order type is ignored, so its actions, routes,
           ' TIFs and time-trigger flag cannot be changed without removing it first.
           If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = False Then
               oOrderSupportInfo.OrderTypes.Add(nOrderType)
               ' The arrays are stored as passed, not copied, so the caller's later changes to
               ' them show up here.
               oOrderSupportInfo.OrderActions.Add(nOrderType, anOrderActions)
               oOrderSupportInfo.OrderRoutes.Add(nOrderType, asOrderRoutes)
               oOrderSupportInfo.OrderTIFs.Add(nOrderType, anOrderTIFs)
               oOrderSupportInfo.OrderTimeTrigger.Add(nOrderType, bAllowTimeTrigger)
           End If

       End Sub

       ''' <summary>
       ''' Remove support for an order type.
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="nOrderType">The order type.</param>
       Private Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) Implements IOrderSupport.RemoveOrderTypeSupport
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)

               ' Removing an order type that was never added leaves the entry unchanged.
               If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                   oOrderSupportInfo.OrderTypes.Remove(nOrderType)
                   oOrderSupportInfo.OrderActions.Remove(nOrderType)
                   oOrderSupportInfo.OrderRoutes.Remove(nOrderType)
                   oOrderSupportInfo.OrderTIFs.Remove(nOrderType)
                   oOrderSupportInfo.OrderTimeTrigger.Remove(nOrderType)
               End If

               ' An emptied symbol type is dropped, so afterwards NumOrderTypes returns -1 rather
               ' than 0.
               If oOrderSupportInfo.OrderTypes.Count <= 0 Then
                   mcolOrderSupportInfo.Remove(nSymbolType)
               End If
           End If
       End Sub

       ''' <summary>
       ''' Is an order type supported.
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="nOrderType">The order type.</param>
       ''' <returns>Boolean indicating order type is supported.</returns>
       Private Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements IOrderSupport.IsOrderTypeSupported
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)
               Return oOrderSupportInfo.OrderTypes.Contains(nOrderType)
           Else
               Return False
           End If
       End Function

       ''' <summary>
       ''' Is an order action supported.
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="nOrderType">The order type.</param>
       ''' <param name="nOrderAction">The order action.</param>
       ''' <returns>Boolean indicating order action is supported.</returns>
       Private Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean Implements IOrderSupport.IsOrderActionSupported
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)
               Dim anOrderActions() As IOrder.enuOrderAction

               If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                   anOrderActions = oOrderSupportInfo.OrderActions(nOrderType)
                   ' Array.IndexOf compares each element with Equals, so any value present in the
                   ' stored array counts as allowed.
                   Return (Array.IndexOf(anOrderActions, nOrderAction) >= 0)
               End If
           End If

           Return False
       End Function

       ''' <summary>
       ''' Is an order route supported.
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="nOrderType">The order type.</param>
       ''' <param name="sOrderRoute">The order route.</param>
       ''' <returns>Boolean indicating order route is supported.</returns>
       Private Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean Implements IOrderSupport.IsOrderRouteSupported
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)
               Dim asOrderRoutes() As String

               If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                   asOrderRoutes = oOrderSupportInfo.OrderRoutes(nOrderType)
                   ' Route names must match exactly. String equality here is ordinal and
                   ' case-sensitive.
                   Return (Array.IndexOf(asOrderRoutes, sOrderRoute) >= 0)
               End If
           End If

           Return False
       End Function

       ''' <summary>
       ''' Is an order time in force supported.
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="nOrderType">The order type.</param>
       ''' <param name="nOrderTIF">The order time in force.</param>
       ''' <returns>Boolean indicating order TIF is supported.</returns>
       Private Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean Implements IOrderSupport.IsOrderTIFSupported
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)
               Dim anOrderTIFs() As IOrder.enuTimeInForce

               If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                   anOrderTIFs = oOrderSupportInfo.OrderTIFs(nOrderType)
                   Return (Array.IndexOf(anOrderTIFs, nOrderTIF) >= 0)
               End If
           End If

           Return False
       End Function

       ''' <summary>
       ''' Are time triggers supported for a symbol type and order type
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="nOrderType">The order type.</param>
       ''' <returns>Boolean indicating time triggers are supported.</returns>
       Private Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean Implements IOrderSupport.IsTimeTriggerSupported
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)

               If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                   ' The flag also stands for Gtc and Gtc72 support, as documented on
                   ' AddOrderTypeSupport.
                   Return oOrderSupportInfo.OrderTimeTrigger(nOrderType)
               End If
           End If

           Return False
       End Function

       ''' <summary>
       ''' Gets the order type support for a symbol type.
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="nIndex">Index of order type enum.</param>
       ''' <returns>order type given nSymbolType and nIndex.</returns>
       Private Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType Implements IOrderSupport.GetOrderType
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)
               ' The index must lie between 0 and NumOrderTypes - 1, or List raises
               ' ArgumentOutOfRangeException.
               Return oOrderSupportInfo.OrderTypes(nIndex)
           Else
               ' An unknown symbol type returns enum value 0. Callers cannot tell this apart from
               ' a real order type whose value is 0.
               Return CType(0S, IOrder.enuOrderType)
           End If
       End Function

       ''' <summary>
       ''' Gets the order type support for a symbol type.
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="anOrderTypes">Enumerated order types.</param>
       ''' <returns>Total number of enumerated order types.</returns>
       Private Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer Implements IOrderSupport.GetOrderTypes
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)
               ' ToArray returns a copy, so changing the returned array does not alter the stored
               ' list.
               anOrderTypes = oOrderSupportInfo.OrderTypes.ToArray
               Return oOrderSupportInfo.OrderTypes.Count
           Else
               ' -1 marks an unknown symbol type, and the caller's array is left as passed.
               Return -1
           End If
       End Function

       ''' <summary>
       ''' Get order type specific info.
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="nOrderType">The order type.</param>
       ''' <param name="anOrderActions">Allowable actions for order type in ByRef.</param>
       ''' <param name="asOrderRoutes">Allowable routes for order type in ByRef.</param>
       ''' <param name="anOrderTIFs">Allowable time in forces for order type in ByRef.</param>
       ''' <param name="bAllowTimeTrigger">Allow: time trigger, Gtc, Gtc72 in ByRef.</param>
       Private Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean) Implements IOrderSupport.GetOrderTypeSupport
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)

               ' An unknown symbol or order type leaves every ByRef value as the caller passed
               ' it.
               If oOrderSupportInfo.OrderTypes.Contains(nOrderType) = True Then
                   anOrderActions = oOrderSupportInfo.OrderActions(nOrderType)
                   asOrderRoutes = oOrderSupportInfo.OrderRoutes(nOrderType)
                   anOrderTIFs = oOrderSupportInfo.OrderTIFs(nOrderType)
                   bAllowTimeTrigger = oOrderSupportInfo.OrderTimeTrigger(nOrderType)
               End If
           End If
       End Sub

       ''' <summary>
       ''' Get order type specific info by index.
       ''' </summary>
       ''' <param name="nSymbolType">The VT symbol type.</param>
       ''' <param name="nIndex">Index into OrderTypes collection.</param>
       ''' <param name="anOrderActions">Allowable actions for order type in ByRef.</param>
       ''' <param name="asOrderRoutes">Allowable routes for order type in ByRef.</param>
       ''' <param name="anOrderTIFs">Allowable time in forces for order type in ByRef.</param>
       ''' <param name="bAllowTimeTrigger">Allow: time trigger, Gtc, Gtc72 in ByRef/</param>
       Private Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean) Implements IOrderSupport.GetOrderTypeSupportByIndex
           If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
               Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)
               Dim nOrderType As IOrder.enuOrderType

               ' No Contains check is needed. Every type in OrderTypes has an entry in all four
               ' dictionaries, and only the index has to be in range.
               nOrderType = oOrderSupportInfo.OrderTypes(nIndex)
               anOrderActions = oOrderSupportInfo.OrderActions(nOrderType)
               asOrderRoutes = oOrderSupportInfo.OrderRoutes(nOrderType)
               anOrderTIFs = oOrderSupportInfo.OrderTIFs(nOrderType)
               bAllowTimeTrigger = oOrderSupportInfo.OrderTimeTrigger(nOrderType)
           End If
       End Sub

       ''' <summary>
       ''' Gets the number of supported accounts.
       ''' </summary>
       ''' <value>Integer</value>
       ''' <returns>Number of supported accounts.</returns>
       Private ReadOnly Property NumSupportedAccounts() As Integer Implements IOrderSupport.NumSupportedAccounts
           Get
               Return mcolAccounts.Count
           End Get
       End Property

       ''' <summary>
       ''' Gets the number of supported order types for a symbol type.
       ''' </summary>
       ''' <value>Integer</value>
       ''' <returns>Number of supported order types.</returns>
       Private ReadOnly Property NumOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer Implements IOrderSupport.NumSupportedOrderTypes
           Get
               If mcolOrderSupportInfo.ContainsKey(nSymbolType) = True Then
                   Dim oOrderSupportInfo As COrderSupportInfo = mcolOrderSupportInfo(nSymbolType)
                   Return oOrderSupportInfo.OrderTypes.Count
               Else
                   ' A registered symbol type always has at least one order type, so a count of 0
                   ' is never returned. Only -1 marks an unsupported symbol type.
                   Return -1
               End If
           End Get
       End Property

       Private Property DefaultRoute() As String Implements IOrderSupport.DefaultRoute
           Get
               Return msDefaultRoute
           End Get
           Set(ByVal sDefaultRoute As String)
               msDefaultRoute = sDefaultRoute
           End Set
       End Property
       Private msDefaultRoute As String

       Private Property PaperBased() As Boolean Implements IOrderSupport.PaperBased
           Get
               Return mbPaperBased
           End Get
           Set(ByVal bPaperBased As Boolean)
               mbPaperBased = bPaperBased
           End Set
       End Property
       Private mbPaperBased As Boolean

       Private Property AllorNone() As Boolean Implements IOrderSupport.AllorNone
           Get
               Return mbAllorNone
           End Get
           Set(ByVal bAllorNone As Boolean)
               mbAllorNone = bAllorNone
           End Set
       End Property
       Private mbAllorNone As Boolean

       Private Property MaxLeverage() As Single Implements IOrderSupport.MaxLeverage
           Get
               Return mfMaxLeverage
           End Get
           Set(ByVal fMaxLeverage As Single)
               mfMaxLeverage = fMaxLeverage
           End Set
       End Property
       Private mfMaxLeverage As Single

       ''' <summary>
       ''' Keyed by symbol type. An entry exists only while it holds at least one order type.
       ''' </summary>
       Private mcolOrderSupportInfo As Dictionary(Of enuSymbolType, COrderSupportInfo)
   End Class
