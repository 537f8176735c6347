Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The symbol lists (goSymbolListManager): the lists database Database\SymLists.otd of the Data
''' folder, whose table [Lists] holds each list's ID, name, type and the count of symbols that
''' passed it at its last evaluation (TotalCount), and what the lists keep in the symbols database:
''' a list's field of [Symbols] and the fundamental fields its rules test. Making it makes the
''' fundamental scans (goFundamentalScans) too.
''' </summary>
Public Class CSymbolListManager

    Private Const LISTS_DATABASE As String = "SymLists.otd"
    Private Const DB_LOCALE As String = ";LANGID=0x0409;CP=1252;COUNTRY=0"

    Private moDB As DAO.Database

    ''' <summary>
    ''' Opens the lists database in sDataFolder\Database, made with its table at first use.
    ''' </summary>
    Public Sub New(ByVal sDataFolder As String)
        Dim sPath As String = Path.Combine(sDataFolder, "Database", LISTS_DATABASE)

        Directory.CreateDirectory(Path.GetDirectoryName(sPath))
        If File.Exists(sPath) Then
            moDB = New DAO.DBEngine().OpenDatabase(sPath)
        Else
            moDB = New DAO.DBEngine().CreateDatabase(sPath, DB_LOCALE)
            moDB.Execute("CREATE TABLE [Lists] ([ListID] LONG, [ListName] TEXT(255), [ListType] LONG, [TotalCount] LONG)")
        End If
        goFundamentalScans = New CFundamentalScans
    End Sub

    Public ReadOnly Property DAOSystemLists() As DAO.Database
        Get
            Return moDB
        End Get
    End Property

    ''' <summary>
    ''' Gives oList the ID of the list of its name and nListType in [Lists], a new one when there is
    ''' none (a user's list: below every ID so far, so it is negative), and the properties of its
    ''' type (CSymbolList.SetDefaultProperties). Returns oList.
    ''' </summary>
    Public Function AddList(ByVal oList As CSymbolList, ByVal nListType As enuListType) As CSymbolList
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nListID As Integer = 0
            Dim rs As DAO.Recordset = moDB.OpenRecordset("SELECT [ListID], [ListName], [ListType] FROM [Lists]", DAO.RecordsetTypeEnum.dbOpenSnapshot)

            oList.ListID = ""
            Do While Not rs.EOF
                nListID = Math.Min(nListID, CInt(rs.Fields("ListID").Value))
                If rs.Fields("ListName").Value = oList.ListName AndAlso rs.Fields("ListType").Value = nListType Then oList.ListID = CStr(rs.Fields("ListID").Value)
                rs.MoveNext()
            Loop
            rs.Close()

            If oList.ListID.Length = 0 Then
                oList.ListID = CStr(nListID - 1)
                Dim qdf As DAO.QueryDef = moDB.CreateQueryDef("", "PARAMETERS parListID Long, parListName Text ( 255 ), parListType Long; " _
                    & "INSERT INTO [Lists] ([ListID], [ListName], [ListType], [TotalCount]) VALUES (parListID, parListName, parListType, 0)")
                qdf.Parameters("parListID").Value = CInt(oList.ListID)
                qdf.Parameters("parListName").Value = oList.ListName
                qdf.Parameters("parListType").Value = CInt(nListType)
                qdf.Execute(DAO.RecordsetOptionEnum.dbFailOnError)
            End If

            oList.SetDefaultProperties(nListType)
            AddList = oList
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Resets the list's field of the symbols database before its evaluation: a list that is not
    ''' query based gets its field [LIST_n] (added when missing) set to 0 for every symbol. With
    ''' bUpdateFields the fields the lists read are first brought up to date
    ''' (CDBCD.UpdateSymbolFields).
    ''' </summary>
    Public Sub ResetListDBField(ByVal oList As CSymbolList, ByVal bUpdateFields As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeStock)

            If bUpdateFields Then goDBCD.UpdateSymbolFields(oDB)
            If Not oList.IsQueryBased Then
                goDBCD.AddSymbolField(oDB, oList.ListShortName, "LONG")
                oDB.ExecuteNonQuery("UPDATE [Symbols] SET [" & oList.ListShortName & "] = 0")
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the static symbols of a static list or custom group, whose SQLText finds its symbols
    ''' by its ID in their [StaticLists] field: the ID goes to the field of exactly those symbols.
    ''' The list's count becomes the number of them in the symbols database (CSymbolList.SaveCount).
    ''' </summary>
    Public Sub SaveStaticSymbols(ByVal oList As CSymbolList)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeStock)
            Dim sMark As String = "|" & oList.ListID & "|"
            Dim nNumSymbols As Integer

            goDBCD.UpdateSymbolFields(oDB)
            Dim rs As DAO.Recordset = oDB.Database.OpenRecordset("SELECT [Symbol], [StaticLists] FROM [Symbols]")
            Do While Not rs.EOF
                Dim sLists As String = If(IsDBNull(rs.Fields("StaticLists").Value), "|", rs.Fields("StaticLists").Value)
                Dim bStatic As Boolean = oList.StaticSymbols.ContainsKey(rs.Fields("Symbol").Value)
                If bStatic <> sLists.Contains(sMark) Then
                    rs.Edit()
                    rs.Fields("StaticLists").Value = If(bStatic, sLists & oList.ListID & "|", sLists.Replace(sMark, "|"))
                    rs.Update()
                End If
                rs.MoveNext()
            Loop
            rs.Close()

            oList.GetNumOfSymbols(nNumSymbols)
            oList.SaveCount(nNumSymbols)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The values of the fundamental field sField over the symbols, lowest first, in adblRangeInfo
    ''' (empty for a field that is not fundamental or has no values).
    ''' </summary>
    Public Sub GetFieldDataPoints(ByRef adblRangeInfo() As Double, ByVal sField As String)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim colValues As New Generic.List(Of Double)

            If CDBCD.IsFundamentalField(sField) Then
                Dim oDB As CClientDatabase = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeStock)
                goDBCD.UpdateSymbolFields(oDB)
                Dim rs As DAO.Recordset = oDB.Database.OpenRecordset("SELECT [" & sField & "] FROM [Symbols] WHERE [" & sField & "] Is Not Null ORDER BY [" & sField & "]", DAO.RecordsetTypeEnum.dbOpenSnapshot)
                Do While Not rs.EOF
                    colValues.Add(CDbl(rs.Fields(0).Value))
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
            adblRangeInfo = colValues.ToArray()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' The value at sPercent percent (0 to 100) of the values of GetFieldDataPoints: 0 the lowest,
    ''' 100 the highest, 50 the middle one. NaN when there are no values or sPercent is no such
    ''' number.
    ''' </summary>
    Public Function GetDataPointValue(ByVal adblRangeInfo() As Double, ByVal sPercent As String) As Double
        Dim dPercent As Double

        If adblRangeInfo Is Nothing OrElse adblRangeInfo.Length = 0 OrElse _
            Not Double.TryParse(sPercent, NumberStyles.Float, CultureInfo.InvariantCulture, dPercent) OrElse dPercent < 0 OrElse dPercent > 100 Then
            Return Double.NaN
        End If
        Return adblRangeInfo(CInt(Math.Round(dPercent / 100 * (adblRangeInfo.Length - 1))))
    End Function

End Class
