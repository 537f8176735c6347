Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modLocalize
Imports VTBase70.modOTError

''' <summary>
''' The fundamental rules of the symbol lists (goFundamentalScans): a range rule on a fundamental
''' field of the symbols database becomes a condition on [Symbols], the rule's SQLText, which the
''' lists' evaluation runs in SQL.
''' </summary>
Public Class CFundamentalScans

    ''' <summary>
    ''' Checks the rule and sets its SQLText: field F from lower value L to upper value U gives
    ''' "[F] &gt;= L AND [F] &lt;= U", the upper-only and lower-only rules one side of it; with
    ''' IsUsingPercentage the values are percentages of the field's spread over the symbols. A blank
    ''' rule gives "". For a field that is not fundamental, or a value that is not a number, it adds
    ''' a line to sErrors and returns False.
    ''' </summary>
    Public Function ParseScript(ByVal oRule As CCriteriaRule, ByRef sErrors As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim bLower As Boolean, bUpper As Boolean, dLower As Double, dUpper As Double
            Dim sField As String = "[" & oRule.FieldShortName & "]"

            oRule.SQLText = ""
            Select Case oRule.CriteriaRuleType
                Case enuCriteriaRuleType.enuBlank
                    Return True
                Case enuCriteriaRuleType.enuFundamentalRangeBoth
                    bLower = True
                    bUpper = True
                Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                    bLower = True
                Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                    bUpper = True
            End Select

            If Not (bLower OrElse bUpper) OrElse Not CDBCD.IsFundamentalField(oRule.FieldShortName) Then
                sErrors &= TL("%1 is not a fundamental field", oRule.FieldShortName) & vbCrLf
                Return False
            End If
            If (bLower AndAlso Not RuleValue(oRule, oRule.LowerValue, dLower)) OrElse (bUpper AndAlso Not RuleValue(oRule, oRule.UpperValue, dUpper)) Then
                sErrors &= TL("%1: the values must be numbers", oRule.FieldShortName) & vbCrLf
                Return False
            End If

            If bLower Then oRule.SQLText = sField & " >= " & CSymbolList.NumericToUS(dLower)
            If bLower AndAlso bUpper Then oRule.SQLText &= " AND "
            If bUpper Then oRule.SQLText &= sField & " <= " & CSymbolList.NumericToUS(dUpper)
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' A value of the rule as a number: the number written (with "." before the decimals), or with
    ''' IsUsingPercentage the field's value at that percentage of its spread. False when there is
    ''' none.
    ''' </summary>
    Private Function RuleValue(ByVal oRule As CCriteriaRule, ByVal sValue As String, ByRef dValue As Double) As Boolean
        If Not oRule.IsUsingPercentage Then
            Return Double.TryParse(sValue, NumberStyles.Float, CultureInfo.InvariantCulture, dValue)
        End If

        Dim adblRangeInfo() As Double = Nothing
        goSymbolListManager.GetFieldDataPoints(adblRangeInfo, oRule.FieldShortName)
        dValue = goSymbolListManager.GetDataPointValue(adblRangeInfo, sValue)
        Return Not Double.IsNaN(dValue)
    End Function

    ''' <summary>
    ''' Applies a fundamental rule to the symbols left (htSymbols, by symbol) of a list evaluated
    ''' symbol by symbol: those of them that do not meet sFilter, the list's criteria so far, and the
    ''' rule's SQLText move to htMismatch. nNumSymbols and the rule's SymbolCount become the number
    ''' left.
    ''' </summary>
    Public Sub Evaluate2(ByVal sFilter As String, ByRef nNumSymbols As Integer, ByVal oRule As CCriteriaRule, ByVal htSymbols As SortedList, ByVal htMismatch As SortedList)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim colPassed As New Generic.HashSet(Of String)
            Dim rs As DAO.Recordset = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeStock).Database.OpenRecordset( _
                "SELECT [Symbol] FROM [Symbols] WHERE (" & sFilter & ") AND (" & oRule.SQLText & ")", DAO.RecordsetTypeEnum.dbOpenSnapshot)

            Do While Not rs.EOF
                colPassed.Add(CStr(rs.Fields("Symbol").Value))
                rs.MoveNext()
            Loop
            rs.Close()

            For Each sSymbol As String In New ArrayList(htSymbols.Keys)
                If Not colPassed.Contains(sSymbol) Then
                    htMismatch(sSymbol) = htSymbols(sSymbol)
                    htSymbols.Remove(sSymbol)
                End If
            Next sSymbol

            nNumSymbols = htSymbols.Count
            oRule.SymbolCount = nNumSymbols
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

End Class
