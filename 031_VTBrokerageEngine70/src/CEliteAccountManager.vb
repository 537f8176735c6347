' Caches a per-broker, per-account "send trades" flag, loading each one from the brokerage INI
' table on first read. Writes go to the table and then into the cache. Broker names get an
' "EliteTrader_" prefix, and both lookup levels ignore case under the current culture.
Imports VTUtility70
Imports VTBrokerageUtility70

Public Class CEliteAccountManager
	Private mcolSend As New SortedList(Of String, SortedList(Of String, Boolean))(StringComparer.CurrentCultureIgnoreCase)

	Default Public Property SendTrades(ByVal sBroker As String, ByVal sAccountName As String) As Boolean
		Get
			sBroker = "EliteTrader_" & sBroker
			If mcolSend.ContainsKey(sBroker) = False Then
				mcolSend.Add(sBroker, New SortedList(Of String, Boolean)(StringComparer.CurrentCultureIgnoreCase))
			End If
			With mcolSend(sBroker)
				If Not (.ContainsKey(sAccountName)) Then
					Dim oIni As CIni
					oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
					.Add(sAccountName, oIni.LoadData("TradeProcessor_" & sBroker, sAccountName, False))
					oIni.Dispose()
				End If
				Return .Item(sAccountName)
			End With
		End Get
		Set(ByVal bValue As Boolean)
			Dim oIni As CIni

			' The getter takes the raw broker name and adds the prefix itself. The table is
			' written only when the value actually changes.
			If bValue = SendTrades(sBroker, sAccountName) Then Exit Property

			sBroker = "EliteTrader_" & sBroker
			With mcolSend
				oIni = New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
				oIni.SaveData("TradeProcessor_" & sBroker, sAccountName, bValue)
				oIni.Dispose()

				If Not (.ContainsKey(sBroker)) Then Call .Add(sBroker, New SortedList(Of String, Boolean)(StringComparer.CurrentCultureIgnoreCase))
				With .Item(sBroker)
					.Item(sAccountName) = bValue
				End With
			End With

		End Set
	End Property
End Class
