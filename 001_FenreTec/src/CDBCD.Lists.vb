Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' What the symbol lists need of the symbols database: the symbols that pass a list's criteria
''' (an SQL condition on [Symbols]), and the fields of [Symbols] the lists read beyond the symbols
''' themselves: [Status] ('A' for an active symbol; every symbol of the store is), [StaticLists]
''' (the IDs of the static lists holding the symbol, as "|id|id|"), [LIST_n] (one a list, added by
''' CSymbolListManager.ResetListDBField) and the fundamental fields the rules test.
''' </summary>
Partial Public Class CDBCD

    ''' <summary>
    ''' The symbols database of the symbol lists.
    ''' </summary>
    Private Const LISTS_COUNTRY As String = "US"

    ''' <summary>
    ''' The fundamental fields of [Symbols] a rule can test, from the symbol's last daily bar in the
    ''' price store: its close and its volume.
    ''' </summary>
    Private Shared ReadOnly masFundamentalFields() As String = {"LastPrice", "LastVolume"}

    Friend Shared Function IsFundamentalField(ByVal sField As String) As Boolean
        Return Array.Exists(masFundamentalFields, Function(sName) String.Equals(sName, sField, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The number of symbols of the lists' symbols database that meet sSQLText (and are active with
    ''' bActiveOnly). True when there is one at least.
    ''' </summary>
    Public Function GetNumSymbolSQL(ByVal nSymbolType As enuSymbolType, ByVal sSQLText As String, ByVal bActiveOnly As Boolean, ByRef nNumSymbols As Integer) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            nNumSymbols = CInt(GetSymbolsDatabase(LISTS_COUNTRY, nSymbolType).ExecuteScalar("SELECT Count(*) FROM [Symbols] WHERE " & ListFilter(sSQLText, bActiveOnly)))
            GetNumSymbolSQL = (nNumSymbols > 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The symbols of the symbols database of sCountry that meet sSQLText (and are active with
    ''' bActiveOnly), in atSymbols (empty when none). True when there is one at least.
    ''' </summary>
    Public Function GetSymbolListSQL(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal sSQLText As String, ByVal bActiveOnly As Boolean, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim colSymbols As New Generic.List(Of TypeSymbol)
            Dim rs As DAO.Recordset = GetSymbolsDatabase(sCountry, nSymbolType).Database.OpenRecordset("SELECT [Symbol], [Country], [Exchange], [Type], [Name] FROM [Symbols] WHERE " & ListFilter(sSQLText, bActiveOnly), DAO.RecordsetTypeEnum.dbOpenSnapshot)

            Do While Not rs.EOF
                Dim tSymbol As New TypeSymbol(rs.Fields("Symbol").Value & "", rs.Fields("Country").Value & "", rs.Fields("Exchange").Value & "", CInt(rs.Fields("Type").Value))
                tSymbol.sName = rs.Fields("Name").Value & ""
                colSymbols.Add(tSymbol)
                rs.MoveNext()
            Loop
            rs.Close()

            atSymbols = colSymbols.ToArray()
            nNumSymbols = atSymbols.Length
            GetSymbolListSQL = (nNumSymbols > 0)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Private Shared Function ListFilter(ByVal sSQLText As String, ByVal bActiveOnly As Boolean) As String
        ListFilter = "(" & sSQLText & ")"
        If bActiveOnly Then ListFilter &= " AND ([Status] = 'A')"
    End Function

    ''' <summary>
    ''' Adds the fields [Status], [StaticLists] and the fundamental fields to [Symbols] where it
    ''' lacks them, marks the symbols with no status active, and sets every symbol's fundamental
    ''' fields from its last daily bar in the price store (Null when the store has none).
    ''' </summary>
    Friend Sub UpdateSymbolFields(ByVal oDB As CClientDatabase)
        Dim adDate() As Date = Nothing, afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing, dLastUpdated As Date
        Dim nNumRec As Integer

        AddSymbolField(oDB, "Status", "TEXT(1)")
        AddSymbolField(oDB, "StaticLists", "TEXT(255)")
        For Each sField As String In masFundamentalFields
            AddSymbolField(oDB, sField, "DOUBLE")
        Next sField

        Dim rs As DAO.Recordset = oDB.Database.OpenRecordset("SELECT [Symbol], [Country], [Exchange], [Type], [Status], [LastPrice], [LastVolume] FROM [Symbols]")
        Do While Not rs.EOF
            nNumRec = goGlobals.goLoadSave.LoadData(rs.Fields("Symbol").Value & "", rs.Fields("Country").Value & "", rs.Fields("Exchange").Value & "", CInt(rs.Fields("Type").Value), String.Empty, _
                enuProfileMode.enuEOD, 1, Nothing, enuPeriodicity.enuPeriodDaily, 1, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, dLastUpdated)
            rs.Edit()
            If IsDBNull(rs.Fields("Status").Value) Then rs.Fields("Status").Value = "A"
            rs.Fields("LastPrice").Value = If(nNumRec > 0, CObj(CDbl(afClose(nNumRec - 1))), DBNull.Value)
            rs.Fields("LastVolume").Value = If(nNumRec > 0, CObj(CDbl(afVolume(nNumRec - 1))), DBNull.Value)
            rs.Update()
            rs.MoveNext()
        Loop
        rs.Close()
    End Sub

    ''' <summary>
    ''' Adds the field sField of type sType (a Jet type) to [Symbols] unless it has it.
    ''' </summary>
    Friend Sub AddSymbolField(ByVal oDB As CClientDatabase, ByVal sField As String, ByVal sType As String)
        Try
            oDB.Database.OpenRecordset("SELECT [" & sField & "] FROM [Symbols] WHERE 1 = 0").Close()
        Catch ex As Exception
            oDB.Database.Execute("ALTER TABLE [Symbols] ADD COLUMN [" & sField & "] " & sType)
        End Try
    End Sub

End Class
