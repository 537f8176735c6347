' A stand-in for the DAO COM library (the Jet database engine) that hands on to SQLite through
' Mono.Data.Sqlite. This class turns the Jet SQL the program writes into SQL that SQLite runs:
'   - a PARAMETERS clause is taken off and its names become the bound parameters @p0, @p1, ...;
'   - "double-quoted" strings become 'single-quoted', #date# literals become DATE_FORMAT text,
'     and the words True and False become 1 and 0;
'   - the wildcards * and ? of a Like pattern become SQLite's % and _;
'   - Jet column types in CREATE TABLE and ALTER TABLE ... ADD become SQLite ones (TEXT(n), MEMO
'     -> TEXT COLLATE NOCASE, as Jet compares text without regard to case; LONG -> INT; YESNO ->
'     BOOLEAN DEFAULT 0; IMAGE, LONGBINARY, OLEOBJECT -> BLOB; COUNTER -> INTEGER PRIMARY KEY
'     AUTOINCREMENT; ...);
'   - UPDATE a INNER JOIN b ON c SET a.x = b.y WHERE w becomes UPDATE a SET x = b.y FROM b
'     WHERE (c) AND (w), and the columns an UPDATE sets lose their table (a.x -> x);
'   - a SELECT from one table without join, grouping or DISTINCT names that table, so that a
'     recordset can write its rows back through the rowid.
' Square-bracket names are left as they are; SQLite reads them.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Text

Friend Class CJetSql

    Private Enum enuTokenKind
        tokSpace
        tokWord
        tokBracket
        tokString
        tokDate
        tokSymbol
    End Enum

    Private Class CToken
        Public nKind As enuTokenKind
        Public sText As String
        ' Parenthesis depth; a parenthesis has the depth of the text around it.
        Public nDepth As Integer
    End Class

    Private mcolTokens As List(Of CToken)
    Private ReadOnly mcolParameterNames As New List(Of String)
    Private msSourceTable As String = ""
    Private mnSelectWord As Integer = -1

    Friend Sub New(ByVal sJetSQL As String)
        mcolTokens = Tokenize(sJetSQL)
        TakeParameters()
        TranslateLiterals()

        Select Case FirstWord()
            Case "CREATE"
                TranslateCreateTable()
            Case "ALTER"
                TranslateAlterTable()
            Case "UPDATE"
                TranslateUpdate()
            Case "SELECT"
                FindSourceTable()
        End Select

        MarkParameters()
    End Sub

    ''' <summary>
    ''' The statement as SQLite runs it.
    ''' </summary>
    Friend ReadOnly Property Sql() As String
        Get
            Return JoinTokens(0, mcolTokens.Count - 1)
        End Get
    End Property

    ''' <summary>
    ''' The names of the PARAMETERS clause, in order; name i is bound as @pi.
    ''' </summary>
    Friend ReadOnly Property ParameterNames() As List(Of String)
        Get
            Return mcolParameterNames
        End Get
    End Property

    ''' <summary>
    ''' The table (as written, e.g. "[TradePlans]") a SELECT reads alone, or "" when its rows
    ''' cannot be written back.
    ''' </summary>
    Friend ReadOnly Property SourceTable() As String
        Get
            Return msSourceTable
        End Get
    End Property

    ''' <summary>
    ''' The SELECT with the rowid put before its columns, for a SELECT with a SourceTable.
    ''' </summary>
    Friend Function SqlWithRowId(ByVal sRowIdName As String) As String
        Return JoinTokens(0, mnSelectWord) & " rowid AS [" & sRowIdName & "], " & JoinTokens(mnSelectWord + 1, mcolTokens.Count - 1)
    End Function

    ''' <summary>
    ''' True when the text is a statement; OpenRecordset takes anything else as a table name.
    ''' </summary>
    Friend Shared Function IsStatement(ByVal sText As String) As Boolean
        Dim sFirst As String = sText.TrimStart().Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf, "("c, "["c}, 2)(0).ToUpperInvariant()
        Return sText.TrimStart().StartsWith("(") OrElse sFirst = "SELECT" OrElse sFirst = "PARAMETERS" OrElse sFirst = "TRANSFORM"
    End Function

    Private Shared Function Tokenize(ByVal sSQL As String) As List(Of CToken)
        Dim colTokens As New List(Of CToken)
        Dim nPos As Integer = 0
        Dim nEnd As Integer
        Dim nDepth As Integer = 0
        Dim nKind As enuTokenKind
        Dim cCurrent As Char

        Do While nPos < sSQL.Length
            cCurrent = sSQL(nPos)
            nEnd = nPos + 1
            If Char.IsWhiteSpace(cCurrent) Then
                nKind = enuTokenKind.tokSpace
                Do While nEnd < sSQL.Length AndAlso Char.IsWhiteSpace(sSQL(nEnd))
                    nEnd += 1
                Loop
            ElseIf cCurrent = "'"c OrElse cCurrent = """"c Then
                ' A doubled quote inside the string stands for one quote.
                nKind = enuTokenKind.tokString
                Do While nEnd < sSQL.Length
                    If sSQL(nEnd) = cCurrent Then
                        If nEnd + 1 < sSQL.Length AndAlso sSQL(nEnd + 1) = cCurrent Then
                            nEnd += 2
                        Else
                            nEnd += 1
                            Exit Do
                        End If
                    Else
                        nEnd += 1
                    End If
                Loop
            ElseIf cCurrent = "["c Then
                nKind = enuTokenKind.tokBracket
                nEnd = sSQL.IndexOf("]"c, nPos + 1) + 1
                If nEnd = 0 Then nEnd = sSQL.Length
            ElseIf cCurrent = "#"c AndAlso sSQL.IndexOf("#"c, nPos + 1) > 0 Then
                nKind = enuTokenKind.tokDate
                nEnd = sSQL.IndexOf("#"c, nPos + 1) + 1
            ElseIf Char.IsLetterOrDigit(cCurrent) OrElse cCurrent = "_"c Then
                nKind = enuTokenKind.tokWord
                Do While nEnd < sSQL.Length AndAlso (Char.IsLetterOrDigit(sSQL(nEnd)) OrElse sSQL(nEnd) = "_"c)
                    nEnd += 1
                Loop
            Else
                nKind = enuTokenKind.tokSymbol
            End If

            Dim oToken As New CToken With {.nKind = nKind, .sText = sSQL.Substring(nPos, nEnd - nPos)}
            If oToken.sText = ")" Then nDepth -= 1
            oToken.nDepth = nDepth
            If oToken.sText = "(" Then nDepth += 1
            colTokens.Add(oToken)
            nPos = nEnd
        Loop

        Return colTokens
    End Function

    Private Function JoinTokens(ByVal nFirst As Integer, ByVal nLast As Integer) As String
        Dim sbText As New StringBuilder
        For nIndex As Integer = Math.Max(nFirst, 0) To Math.Min(nLast, mcolTokens.Count - 1)
            sbText.Append(mcolTokens(nIndex).sText)
        Next
        Return sbText.ToString()
    End Function

    ''' <summary>
    ''' The index of the next token after nIndex that is not white space, or -1.
    ''' </summary>
    Private Function NextToken(ByVal nIndex As Integer) As Integer
        For nNext As Integer = nIndex + 1 To mcolTokens.Count - 1
            If mcolTokens(nNext).nKind <> enuTokenKind.tokSpace Then Return nNext
        Next
        Return -1
    End Function

    Private Function PreviousToken(ByVal nIndex As Integer) As Integer
        For nPrevious As Integer = nIndex - 1 To 0 Step -1
            If mcolTokens(nPrevious).nKind <> enuTokenKind.tokSpace Then Return nPrevious
        Next
        Return -1
    End Function

    Private Function IsWord(ByVal nIndex As Integer, ByVal ParamArray asWords() As String) As Boolean
        If nIndex < 0 OrElse nIndex >= mcolTokens.Count Then Return False
        If mcolTokens(nIndex).nKind <> enuTokenKind.tokWord Then Return False
        Return Array.IndexOf(asWords, mcolTokens(nIndex).sText.ToUpperInvariant()) >= 0
    End Function

    Private Function IsSymbol(ByVal nIndex As Integer, ByVal sSymbol As String) As Boolean
        Return nIndex >= 0 AndAlso nIndex < mcolTokens.Count AndAlso mcolTokens(nIndex).nKind = enuTokenKind.tokSymbol AndAlso mcolTokens(nIndex).sText = sSymbol
    End Function

    ''' <summary>
    ''' The index of the first of the words outside parentheses after nStart, or -1.
    ''' </summary>
    Private Function FindWord(ByVal nStart As Integer, ByVal ParamArray asWords() As String) As Integer
        For nIndex As Integer = nStart + 1 To mcolTokens.Count - 1
            If mcolTokens(nIndex).nDepth = 0 AndAlso IsWord(nIndex, asWords) Then Return nIndex
        Next
        Return -1
    End Function

    Private Function FirstWord() As String
        Dim nFirst As Integer = NextToken(-1)
        If nFirst < 0 OrElse mcolTokens(nFirst).nKind <> enuTokenKind.tokWord Then Return ""
        Return mcolTokens(nFirst).sText.ToUpperInvariant()
    End Function

    ''' <summary>
    ''' True when the token is qualified or qualifies (a.b), so it is a name and not a word of its own.
    ''' </summary>
    Private Function IsQualified(ByVal nIndex As Integer) As Boolean
        Return IsSymbol(PreviousToken(nIndex), ".") OrElse IsSymbol(NextToken(nIndex), ".")
    End Function

    ''' <summary>
    ''' PARAMETERS [p1] Text ( 255 ), [p2] Long; statement -> the statement, and p1, p2 noted.
    ''' </summary>
    Private Sub TakeParameters()
        Dim nSemicolon As Integer
        Dim nName As Integer

        If FirstWord() <> "PARAMETERS" Then Exit Sub
        nSemicolon = mcolTokens.FindIndex(Function(oToken) oToken.nDepth = 0 AndAlso oToken.sText = ";")
        If nSemicolon < 0 Then Exit Sub

        nName = NextToken(NextToken(-1))
        Do While nName > 0 AndAlso nName < nSemicolon
            mcolParameterNames.Add(mcolTokens(nName).sText.Trim("["c, "]"c))
            ' The next name follows the next comma outside parentheses.
            Dim nComma As Integer = mcolTokens.FindIndex(nName, nSemicolon - nName, Function(oToken) oToken.nDepth = 0 AndAlso oToken.sText = ",")
            nName = If(nComma < 0, -1, NextToken(nComma))
        Loop

        mcolTokens.RemoveRange(0, nSemicolon + 1)
    End Sub

    Private Sub TranslateLiterals()
        Dim dDate As Date
        Dim sInner As String

        For nIndex As Integer = 0 To mcolTokens.Count - 1
            Dim oToken As CToken = mcolTokens(nIndex)
            Select Case oToken.nKind
                Case enuTokenKind.tokString
                    If oToken.sText.StartsWith("""") Then
                        sInner = oToken.sText.Substring(1, Math.Max(oToken.sText.Length - 2, 0)).Replace("""""", """")
                        oToken.sText = "'" & sInner.Replace("'", "''") & "'"
                    End If
                    If IsWord(PreviousToken(nIndex), "LIKE") Then
                        oToken.sText = oToken.sText.Replace("*"c, "%"c).Replace("?"c, "_"c)
                    End If
                Case enuTokenKind.tokDate
                    ' Jet reads a date literal in US order (#12/31/2020#) or as yyyy-mm-dd.
                    sInner = oToken.sText.Trim("#"c)
                    If Date.TryParse(sInner, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, dDate) Then
                        oToken.sText = "'" & dDate.ToString(DATE_FORMAT, CultureInfo.InvariantCulture) & "'"
                    End If
                Case enuTokenKind.tokWord
                    If IsWord(nIndex, "TRUE") AndAlso Not IsQualified(nIndex) Then
                        oToken.sText = "1"
                    ElseIf IsWord(nIndex, "FALSE") AndAlso Not IsQualified(nIndex) Then
                        oToken.sText = "0"
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' CREATE TABLE name (column type ..., column type ..., CONSTRAINT ...)
    ''' </summary>
    Private Sub TranslateCreateTable()
        Dim nTable As Integer = NextToken(NextToken(-1))
        Dim nOpen As Integer
        Dim nPrimaryKeys As Integer
        Dim colItem As New List(Of Integer)

        If Not IsWord(nTable, "TABLE") Then Exit Sub
        nOpen = NextToken(NextToken(nTable))
        If Not IsSymbol(nOpen, "(") Then Exit Sub
        nPrimaryKeys = mcolTokens.FindAll(Function(oToken) oToken.nKind = enuTokenKind.tokWord AndAlso oToken.sText.ToUpperInvariant() = "PRIMARY").Count

        For nIndex As Integer = nOpen + 1 To mcolTokens.Count - 1
            Dim oToken As CToken = mcolTokens(nIndex)
            If oToken.nDepth = 0 OrElse (oToken.nDepth = 1 AndAlso oToken.sText = ",") Then
                TranslateColumn(colItem, nPrimaryKeys)
                colItem.Clear()
                If oToken.nDepth = 0 Then Exit For
            Else
                colItem.Add(nIndex)
            End If
        Next
    End Sub

    ''' <summary>
    ''' ALTER TABLE name ADD [COLUMN] column type ...
    ''' </summary>
    Private Sub TranslateAlterTable()
        Dim nAdd As Integer = FindWord(0, "ADD")
        Dim colItem As New List(Of Integer)

        If nAdd < 0 Then Exit Sub
        If IsWord(NextToken(nAdd), "COLUMN") Then nAdd = NextToken(nAdd)
        For nIndex As Integer = nAdd + 1 To mcolTokens.Count - 1
            colItem.Add(nIndex)
        Next
        ' SQLite adds no key column to a table that exists.
        TranslateColumn(colItem, 1)
    End Sub

    ''' <summary>
    ''' Gives one column definition (its token indexes) the SQLite type for its Jet type.
    ''' nPrimaryKeys counts PRIMARY in the whole statement (the column's own included); a COUNTER
    ''' column becomes the key only where none is declared.
    ''' </summary>
    Private Sub TranslateColumn(ByVal colItem As List(Of Integer), ByVal nPrimaryKeys As Integer)
        Dim colWords As List(Of Integer) = colItem.FindAll(Function(nIndex) mcolTokens(nIndex).nKind <> enuTokenKind.tokSpace)
        Dim oType As CToken
        Dim sType As String
        Dim bDropSize As Boolean = True
        Dim bHasDefault As Boolean

        If colWords.Count < 2 Then Exit Sub
        If IsWord(colWords(0), "CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK") Then Exit Sub
        If mcolTokens(colWords(1)).nKind <> enuTokenKind.tokWord Then Exit Sub
        oType = mcolTokens(colWords(1))
        bHasDefault = colWords.Exists(Function(nIndex) IsWord(nIndex, "DEFAULT"))

        Select Case oType.sText.ToUpperInvariant()
            Case "TEXT", "CHAR", "VARCHAR", "CHARACTER", "STRING", "ALPHANUMERIC", "MEMO", "NOTE", "LONGTEXT", "LONGCHAR"
                sType = "TEXT COLLATE NOCASE"
            Case "LONG", "INT", "INTEGER", "INTEGER4"
                sType = "INT"
            Case "SHORT", "SMALLINT", "INTEGER2"
                sType = "SMALLINT"
            Case "BYTE", "TINYINT", "INTEGER1"
                sType = "TINYINT"
            Case "SINGLE", "REAL", "FLOAT4", "IEEESINGLE"
                sType = "REAL"
            Case "DOUBLE", "FLOAT", "FLOAT8", "IEEEDOUBLE", "NUMBER"
                sType = "DOUBLE"
            Case "YESNO", "BIT", "LOGICAL", "LOGICAL1", "BOOLEAN"
                ' A Jet Yes/No field is False until it is set.
                sType = "BOOLEAN" & If(bHasDefault, "", " DEFAULT 0")
            Case "DATETIME", "DATE", "TIME", "TIMESTAMP"
                sType = "DATETIME"
            Case "COUNTER", "AUTOINCREMENT", "IDENTITY"
                ' Numbered by SQLite as the rowid. Where the statement declares a key, the column
                ' is a plain INTEGER (an INTEGER PRIMARY KEY of its own is still numbered).
                sType = If(nPrimaryKeys > 0, "INTEGER", "INTEGER PRIMARY KEY AUTOINCREMENT")
            Case "IMAGE", "LONGBINARY", "OLEOBJECT", "GENERAL", "BINARY", "VARBINARY"
                sType = "BLOB"
            Case Else
                sType = oType.sText
                bDropSize = False
        End Select
        oType.sText = sType

        ' TEXT(50), COUNTER(1, 1): the size or seed has no meaning for the SQLite type.
        If bDropSize AndAlso colWords.Count > 2 AndAlso IsSymbol(colWords(2), "(") Then
            For nIndex As Integer = colWords(2) To colItem(colItem.Count - 1)
                Dim sText As String = mcolTokens(nIndex).sText
                mcolTokens(nIndex).sText = ""
                If sText = ")" AndAlso mcolTokens(nIndex).nDepth = mcolTokens(colWords(2)).nDepth Then Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' UPDATE a INNER JOIN b ON c SET a.x = b.y, ... WHERE w
    '''   -> UPDATE a SET x = b.y, ... FROM b WHERE (c) AND (w);
    ''' UPDATE a SET a.x = y WHERE w -> UPDATE a SET x = y WHERE w.
    ''' </summary>
    Private Sub TranslateUpdate()
        Dim nSet As Integer = FindWord(0, "SET")
        Dim nJoin As Integer = FindWord(0, "JOIN")
        Dim nJoinStart As Integer
        Dim nOn As Integer
        Dim nConditionEnd As Integer
        Dim nWhere As Integer
        Dim sbSQL As New StringBuilder

        If nSet < 0 Then Exit Sub
        nWhere = FindWord(nSet, "WHERE")
        If nWhere < 0 Then nWhere = mcolTokens.Count
        nOn = FindWord(nJoin, "ON")
        If nJoin < 0 OrElse nJoin > nSet OrElse nOn < 0 OrElse nOn > nSet Then
            ' No join: only the tables come off the columns assigned.
            mcolTokens = Tokenize(JoinTokens(0, nSet) & " " & SetListWithoutTables(nSet + 1, nWhere - 1) & " " & JoinTokens(nWhere, mcolTokens.Count - 1))
            Exit Sub
        End If
        nJoinStart = nJoin
        Do While IsWord(PreviousToken(nJoinStart), "INNER", "LEFT", "RIGHT", "OUTER")
            nJoinStart = PreviousToken(nJoinStart)
        Loop
        nConditionEnd = FindWord(nOn, "INNER", "LEFT", "RIGHT", "JOIN", "SET")

        sbSQL.Append("UPDATE ").Append(JoinTokens(NextToken(-1) + 1, nJoinStart - 1).Trim())
        sbSQL.Append(" SET ").Append(SetListWithoutTables(nSet + 1, nWhere - 1).Trim())
        sbSQL.Append(" FROM ").Append(JoinTokens(nJoin + 1, nOn - 1).Trim())
        sbSQL.Append(" ").Append(JoinTokens(nConditionEnd, nSet - 1).Trim())
        sbSQL.Append(" WHERE (").Append(JoinTokens(nOn + 1, nConditionEnd - 1).Trim()).Append(")")
        If nWhere < mcolTokens.Count Then sbSQL.Append(" AND (").Append(JoinTokens(nWhere + 1, mcolTokens.Count - 1).Trim()).Append(")")

        mcolTokens = Tokenize(sbSQL.ToString())
    End Sub

    ''' <summary>
    ''' The SET list with the table taken off each column assigned: SQLite names the target
    ''' columns of UPDATE ... FROM bare.
    ''' </summary>
    Private Function SetListWithoutTables(ByVal nFirst As Integer, ByVal nLast As Integer) As String
        Dim colItems As New List(Of String)
        Dim nStart As Integer = nFirst
        Dim nColumn As Integer

        For nIndex As Integer = nFirst To nLast + 1
            If nIndex > nLast OrElse (mcolTokens(nIndex).nDepth = 0 AndAlso mcolTokens(nIndex).sText = ",") Then
                ' The column assigned starts after the last dot before the equals sign.
                nColumn = nStart
                For nPart As Integer = nStart To nIndex - 1
                    If IsSymbol(nPart, "=") Then Exit For
                    If IsSymbol(nPart, ".") Then nColumn = nPart + 1
                Next
                colItems.Add(JoinTokens(nColumn, nIndex - 1).Trim())
                nStart = nIndex + 1
            End If
        Next

        Return String.Join(", ", colItems)
    End Function

    ''' <summary>
    ''' Notes the table of SELECT ... FROM table [alias] [WHERE ...] [ORDER BY ...].
    ''' </summary>
    Private Sub FindSourceTable()
        Dim nFrom As Integer
        Dim nTable As Integer
        Dim nAfter As Integer

        mnSelectWord = NextToken(-1)
        If FindWord(mnSelectWord, "DISTINCT", "DISTINCTROW", "TOP", "JOIN", "GROUP", "HAVING", "UNION", "INTO") >= 0 Then Exit Sub
        nFrom = FindWord(mnSelectWord, "FROM")
        If nFrom < 0 Then Exit Sub
        For nIndex As Integer = mnSelectWord + 1 To nFrom - 1
            If IsWord(nIndex, "COUNT", "SUM", "AVG", "MIN", "MAX", "FIRST", "LAST") AndAlso IsSymbol(NextToken(nIndex), "(") Then Exit Sub
        Next

        nTable = NextToken(nFrom)
        If nTable < 0 OrElse (mcolTokens(nTable).nKind <> enuTokenKind.tokBracket AndAlso mcolTokens(nTable).nKind <> enuTokenKind.tokWord) Then Exit Sub
        nAfter = NextToken(nTable)
        If IsWord(nAfter, "AS") Then nAfter = NextToken(NextToken(nAfter))
        If nAfter >= 0 AndAlso Not IsWord(nAfter, "WHERE", "ORDER") AndAlso Not IsSymbol(nAfter, ",") AndAlso mcolTokens(nAfter).nKind <> enuTokenKind.tokSymbol Then
            nAfter = NextToken(nAfter)
        End If
        If nAfter >= 0 AndAlso Not IsWord(nAfter, "WHERE", "ORDER") AndAlso Not IsSymbol(nAfter, ";") Then Exit Sub

        msSourceTable = mcolTokens(nTable).sText
    End Sub

    ''' <summary>
    ''' Each name of the PARAMETERS clause, bracketed or bare, becomes @p and its number.
    ''' </summary>
    Private Sub MarkParameters()
        If mcolParameterNames.Count = 0 Then Exit Sub
        For nIndex As Integer = 0 To mcolTokens.Count - 1
            Dim oToken As CToken = mcolTokens(nIndex)
            If oToken.nKind = enuTokenKind.tokWord OrElse oToken.nKind = enuTokenKind.tokBracket Then
                Dim sName As String = oToken.sText.Trim("["c, "]"c)
                Dim nParameter As Integer = mcolParameterNames.FindIndex(Function(sParameter) String.Equals(sParameter, sName, StringComparison.OrdinalIgnoreCase))
                If nParameter >= 0 AndAlso Not IsQualified(nIndex) Then oToken.sText = "@p" & nParameter.ToString(CultureInfo.InvariantCulture)
            End If
        Next
    End Sub

End Class
