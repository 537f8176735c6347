' Keeps brokerage settings in two stores: a Brokers table in the brokerage database, reached
' through one connection opened when the object is built and closed by Dispose, and option values
' read and written through CIni against the same database path. EditSettings loads both into
' frmBrokerageSettings and writes them back only when the dialog returns OK, replacing the whole
' Brokers table. The default broker is split across the two stores: an Elite Broker flag in the
' CIni data, checked first, and a Default column on the table rows. Lookups take a broker's Name
' and read its row, except for fixed names such as Paper, which are answered without the table.
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VTUtility70
Imports VTBase70
Imports VTBrokerageUtility70
Imports VTBrokerageUI70

<VB.ComClass("C9455514-D637-42B3-A236-9D12932B229C", "468C9C3B-2622-462E-BEC9-6692EA7AC445")> _
Public Class CBrokerSettings : Implements IDisposable

    Private Const BROKERS_TABLE As String = "Brokers"
    Private Const ORDER_TRANSLATION_TABLE As String = "OrderTranslation"
    Private Const INI_SECTION_OPTIONS As String = "Brokerage Options"
    Private Const INI_SECTION_ELITE_BROKER As String = "Elite Broker"
    Private Const INI_ITEM_STOP_MARKET_CONVERT As String = "Convert to Stop Market"
    Private Const INI_ITEM_AUTO_ENTER As String = "Auto Enter Trade"
    Private Const INI_ITEM_DEFAULT_BROKER As String = "Default Broker"
    Private Const INI_ITEM_AUTO_CONNECT As String = "Auto Connect On Startup"
    Private Const INI_ITEM_VALIDATE_BROKER_STOP As String = "Validate Broker Stop"
    Private Const INI_ITEM_IGNORE_PAPER_WARNINGS As String = "Ignore Paper Broker Warnings"

    ''' <summary>
    ''' Owned by this object: opened in the constructor and closed and cleared in Dispose. Only
    ''' SaveBrokers checks it for Nothing; the other methods use it as is.
    ''' </summary>
    Private moBrokerageDB As CADOConnection

    ''' <summary>
    ''' Opens the brokerage database, making its tables when they are missing.
    ''' </summary>
    Friend Sub New()
        moBrokerageDB = New CADOConnection
        moBrokerageDB.Open("Data Source=" & CDBUtils.BrokerageDBPath)
        ' Runs after Open because CreateTables queries the live connection, so every later query
        ' can count on the Brokers table existing.
        CreateTables()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        Dim sCallStack As String = String.Empty


        Try
            If Not moBrokerageDB Is Nothing Then
                moBrokerageDB.Close()
                moBrokerageDB = Nothing
            End If

            ' Runs after the connection is closed; if Close throws, this call is skipped.
            GC.SuppressFinalize(Me)

        Catch Exception As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sCallStack)
            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Always returns True, whether the user accepts or cancels the dialog, so callers cannot use
    ''' the result to tell the two apart.
    ''' </summary>
    Friend Function EditSettings( _
        ByVal colBrokers As IBrokerClientCollection, _
        ByVal colForexSpotCodes As System.Collections.SortedList, _
        ByVal colForexContributors As System.Collections.SortedList _
    ) As Boolean

        Dim dtBrokers As DataTable
        Dim DialogResult As System.Windows.Forms.DialogResult
        Dim Ini As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        Dim bConvertToStopMarket As Boolean
        Dim bAutoEnter As Boolean
        Dim bAutoConnect As Boolean
        Dim bIgnorePaperBrokerWarnings As Boolean

        Dim Form As New frmBrokerageSettings

        dtBrokers = LoadBrokers()

        bConvertToStopMarket = Ini.LoadData(INI_SECTION_OPTIONS, INI_ITEM_STOP_MARKET_CONVERT, False)
        bAutoEnter = Ini.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_ENTER, False)
        bAutoConnect = Ini.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_CONNECT, False)
        bIgnorePaperBrokerWarnings = Ini.LoadData(INI_SECTION_OPTIONS, INI_ITEM_IGNORE_PAPER_WARNINGS, False)

        Form.Initialize( _
            colBrokers, _
            colForexSpotCodes, _
            colForexContributors, _
            dtBrokers, _
            bConvertToStopMarket, _
            bAutoEnter, _
            bAutoConnect, _
            bIgnorePaperBrokerWarnings _
        )

        DialogResult = Form.ShowDialog()

        ' On cancel nothing is written, and the broker rows and the four options keep their stored
        ' values.
        If DialogResult = DialogResult.OK Then

            ' GetValues writes the edited rows and flags back into the same locals, which are then
            ' persisted.
            Form.GetValues(dtBrokers, bConvertToStopMarket, bAutoEnter, bAutoConnect, bIgnorePaperBrokerWarnings)

            SaveBrokers(dtBrokers)

            Ini.SaveData(INI_SECTION_OPTIONS, INI_ITEM_STOP_MARKET_CONVERT, bConvertToStopMarket)
            Ini.SaveData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_ENTER, bAutoEnter)
            Ini.SaveData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_CONNECT, bAutoConnect)
            Ini.SaveData(INI_SECTION_OPTIONS, INI_ITEM_IGNORE_PAPER_WARNINGS, bIgnorePaperBrokerWarnings)

        End If

        Ini.Dispose()
        Form.Dispose()

        EditSettings = True

    End Function

    Friend Sub SetDefaultBroker( _
        ByVal sName As String _
    )
        Dim Ini As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        Dim sSQL As String

        ' Every row's Default is cleared first, so at most one row can be marked once the branch
        ' below runs.
        sSQL = "Update [Brokers] Set [Default] = False"
        moBrokerageDB.ExecuteNonQuery(sSQL)

        ' Case-insensitive: "elite broker" also matches. In that case no row stays marked, and the
        ' CIni flag alone names the default.
        If StrComp(sName, INI_SECTION_ELITE_BROKER, CompareMethod.Text) = 0 Then
            '  default the "Elite Broker"
            Ini.SaveData(INI_SECTION_ELITE_BROKER, INI_ITEM_DEFAULT_BROKER, True)
        Else
            ' Name is the table's primary key, so this marks at most one row. An unknown name
            ' marks none, and GetDefaultBroker then falls back to Paper.
            sSQL = "Update [Brokers] Set [Default] = True Where [Name] = '" & modDBUtils.SQLFixup(sName) & "'"
            moBrokerageDB.ExecuteNonQuery(sSQL)

            '  clear the "Elite Broker" default setting
            Ini.SaveData(INI_SECTION_ELITE_BROKER, INI_ITEM_DEFAULT_BROKER, False)
        End If

        Ini.Dispose()
    End Sub

    ''' <summary>
    ''' Returns three of the four options that EditSettings edits; the ignore-paper-warnings flag is
    ''' not read here.
    ''' </summary>
    Friend Sub GetGlobalOptions(ByRef bStopMarket As Boolean, ByRef bAutoTrade As Boolean, ByRef bAutoConnect As Boolean)
        Dim Ini As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)

        bStopMarket = Ini.LoadData(INI_SECTION_OPTIONS, INI_ITEM_STOP_MARKET_CONVERT, False)
        bAutoTrade = Ini.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_ENTER, False)
        bAutoConnect = Ini.LoadData(INI_SECTION_OPTIONS, INI_ITEM_AUTO_CONNECT, False)

        Ini.Dispose()

    End Sub

    Friend Function GetDefaultBroker() As String

        Dim Ini As New CIni(CDBUtils.BrokerageDBPath, CDBUtils.INITableName)
        Dim rsBrokers As System.Data.Common.DbDataReader
        Dim sSQL As String
        Dim bDefaultBroker As Boolean
        Dim sBroker As String = ""

        ' The CIni flag takes precedence over the table. For example, after
        ' SetDefaultBroker("elite broker") this returns the constant's casing, "Elite Broker".
        bDefaultBroker = Ini.LoadData(INI_SECTION_ELITE_BROKER, INI_ITEM_DEFAULT_BROKER, False)
        Ini.Dispose()

        If bDefaultBroker Then
            sBroker = INI_SECTION_ELITE_BROKER
        Else
            sSQL = "Select [Name] From [Brokers] Where [Default] = True"
            rsBrokers = moBrokerageDB.GetDataReaderEx(sSQL)

            ' Only the first marked row is read. SetDefaultBroker leaves at most one marked.
            If rsBrokers.HasRows Then
                rsBrokers.Read()
                sBroker = rsBrokers.Item("Name")
            End If

            rsBrokers.Close()

            'fall back to Paper when no default broker is set
            If sBroker Is Nothing OrElse sBroker.Length = 0 Then sBroker = "Paper"

        End If

        GetDefaultBroker = sBroker

    End Function

    ''' <summary>
    ''' Fills asBrokerNames in the reader's row order and returns the count. With no rows the array
    ''' is left as passed in and 0 is returned. If an exception is caught, the result stays 0.
    ''' </summary>
    Public Function GetNames(ByRef asBrokerNames As String()) As Integer

        Dim sCallStack As String = String.Empty

        Dim rsBrokers As System.Data.Common.DbDataReader
        Dim sSQL As String
        Dim nBrokerCount As Integer

        Try
            sSQL = "Select [Name] From [Brokers]"
            rsBrokers = moBrokerageDB.GetDataReaderEx(sSQL)


            Do While rsBrokers.Read()

                ' Grows the array by one slot per row. For three rows the upper bound goes 0, 1,
                ' 2, and the function returns 3.
                ReDim Preserve asBrokerNames(nBrokerCount)

                asBrokerNames(nBrokerCount) = rsBrokers.Item("Name")

                nBrokerCount = nBrokerCount + 1

            Loop

            rsBrokers.Close()

            GetNames = nBrokerCount

        Catch Exception As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sCallStack)
            LogError(Exception, Err.Number, Err.Description, Exception.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sCallStack, False)
        End Try
    End Function

    Friend Function GetBroker(ByVal sName As String) As String
        Dim rsBrokers As System.Data.Common.DbDataReader
        Dim sSQL As String
        Dim sBroker As String

        ' These built-in names have no Brokers row, so they are returned unchanged. The match
        ' ignores case, so "paper" comes back as "paper".
        If (StrComp(sName, "Paper", CompareMethod.Text) = 0) Or _
           (StrComp(sName, "Simulation", CompareMethod.Text) = 0) Or _
           (StrComp(sName, "SimulationMode", CompareMethod.Text) = 0) Or _
           (StrComp(sName, "Paper-GameMode", CompareMethod.Text) = 0) Or _
           (StrComp(sName, INI_SECTION_ELITE_BROKER, CompareMethod.Text) = 0) Then
            Return sName

        End If

        ' Looks up by the Name column and returns the Broker column. The name passes through
        ' modDBUtils.SQLFixup before it is placed inside the quoted literal.
        sSQL = "Select [Broker] From [Brokers] Where [Name] = '" & modDBUtils.SQLFixup(sName) & "'"

        rsBrokers = moBrokerageDB.GetDataReaderEx(sSQL)

        If rsBrokers.HasRows Then
            rsBrokers.Read()
            sBroker = rsBrokers.Item("Broker")
        End If

        rsBrokers.Close()

        ' When no row matches, sBroker was never assigned, so the result is Nothing.
        GetBroker = sBroker

    End Function

    Friend Sub GetBrokerInfo( _
        ByVal sName As String, _
        ByRef sUserID As String, _
        ByRef sPassword As String, _
        ByRef sHost As String, _
        ByRef nPort As Integer, _
        ByRef nClientID As Integer, _
        ByRef nTimeout As Integer, _
        ByRef fMaxLeverage As Single, _
        ByRef sForexSpotCode As String, _
        ByRef sForexContributor As String _
    )
        Dim rsBrokers As System.Data.Common.DbDataReader
        Dim sSQL As String

        ' When no row matches, every ByRef argument keeps the value the caller passed in, except
        ' nTimeout, which may still be defaulted below.
        sSQL = "Select * From [Brokers] Where [Name] = '" & modDBUtils.SQLFixup(sName) & "'"
        rsBrokers = moBrokerageDB.GetDataReaderEx(sSQL)

        If rsBrokers.HasRows Then
            rsBrokers.Read()

            ' UserID and Password are stored as Base64 text. Each is decoded to bytes and passed
            ' to DecryptTripleDES.
            sUserID = modCommGlobal.DecryptTripleDES(Convert.FromBase64String(rsBrokers.Item("UserID")))
            sPassword = modCommGlobal.DecryptTripleDES(Convert.FromBase64String(rsBrokers.Item("Password")))

            nTimeout = CInt(rsBrokers.Item("Timeout"))
            sHost = CStr(rsBrokers.Item("Host"))
            nPort = CInt(rsBrokers.Item("Port"))
            nClientID = CInt(rsBrokers.Item("ClientID"))
            fMaxLeverage = CSng(rsBrokers.Item("MaxLeverage"))
            sForexSpotCode = CStr(rsBrokers.Item("ForexSpotCode"))
            sForexContributor = CStr(rsBrokers.Item("ForexContributor"))

        End If

        rsBrokers.Close()

        ' Applies even when no row was found. A caller passing 0, or a stored Timeout of -5, gets
        ' 60.
        If nTimeout <= 0 Then nTimeout = 60

    End Sub

    Private Sub CreateTables()

        ' Runs only on first use. An existing table is left as it is, even if its columns differ
        ' from this definition.
        If Not moBrokerageDB.TableExists(BROKERS_TABLE) Then
            Dim sSQL As String
            ' The primary key on Name makes each name unique, so the Where [Name] lookups above
            ' return at most one row.
            sSQL = "CREATE TABLE [Brokers] (" & _
                "[Name]      TEXT(255) NOT NULL,  " & _
                "[Broker]    TEXT(255) NOT NULL,  " & _
                "[UserID]    TEXT(255) NOT NULL,  " & _
                "[Password]  TEXT(255) NOT NULL,  " & _
                "[Default]   BIT NOT NULL, " & _
                "[Timeout]   LONG, [Host] TEXT(255), [Port] LONG, [ClientID] LONG, " & _
                "[MaxLeverage] DOUBLE, [ForexSpotCode] TEXT(255), [ForexContributor] TEXT(255), " & _
                "Primary Key ([Name])" & _
            ")"
            moBrokerageDB.ExecuteNonQuery(sSQL)
        End If

    End Sub

    Private Function LoadBrokers() As DataTable
        Dim dtBrokers As DataTable
        Dim sSQL As String

        sSQL = "Select * From [Brokers]"
        ' The table is named Brokers so the settings form and SaveBrokers work on a DataTable
        ' whose columns match the stored schema.
        dtBrokers = moBrokerageDB.GetDataTable(sSQL, BROKERS_TABLE)

        LoadBrokers = dtBrokers

    End Function

    Private Sub SaveBrokers( _
        ByVal dtBrokers As DataTable _
    )
        Dim db As New CADOConnection()
        Dim sSQL As String

        ' Checked before the second connection is opened. After Dispose nothing is saved, and db
        ' is never opened or disposed.
        If moBrokerageDB Is Nothing Then Return

        ' A separate connection with the same connection string carries the transaction, so
        ' moBrokerageDB stays outside it.
        db.Open(moBrokerageDB.Connection.ConnectionString)

        ' Every stored broker row is deleted before dtBrokers is written back, so dtBrokers
        ' must hold the full set. A row missing from it is lost. Both run in one transaction,
        ' so when the write fails the stored rows stay.
        Using oTransaction As System.Data.Common.DbTransaction = db.Connection.BeginTransaction()
            sSQL = "Delete From [Brokers]"
            db.ExecuteNonQuery(sSQL)

            sSQL = "Select * From [Brokers]"
            ' The table first goes through CADOConnection.CopyAdd, and the result is written with
            ' Update using this Select as its command.
            db.Update(CADOConnection.CopyAdd(dtBrokers), sSQL)
            oTransaction.Commit()
        End Using

        db.Close()
        db.Dispose()

    End Sub

End Class
