Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions

''' <summary>
''' Names and objects of the compiled trade plan rules (one Boolean script function per step and
''' condition). The script host is not part of this program (goIDE stays Nothing), so no rule
''' function is handed out and a condition's script test takes its failure path.
''' </summary>
Public Class CVBAUtils

    ''' <summary>
    ''' The name of the function that holds the rule of one condition, e.g. "_Alpha_B1_S0C2".
    ''' </summary>
    Public Shared Function GetFunctionName(ByVal sModule As String, ByVal nStep As Integer, ByVal nCondition As Integer) As String
        Return sModule & "_S" & CStr(nStep) & "C" & CStr(nCondition)
    End Function

    ''' <summary>
    ''' The rule function of a plan's condition, from the module of the plan's mode and symbol.
    ''' Returns Nothing while no script host compiled the plan's rules.
    ''' </summary>
    Public Shared Function FunctionObject(ByVal nMode As VTBase70.enuMode, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal nStep As Integer, ByVal nCondition As Integer) As CVBAFuncBool
        Dim sModule As String

        If goIDE Is Nothing Then Return Nothing

        sModule = "_" & CStr(CInt(nMode)) & "_" & sSymbol & "_" & sCountry & "_" & sExchange & "_" & CStr(CInt(nSymbolType))
        Return New CVBAFuncBool(AppDomain.CurrentDomain.BaseDirectory & "VBA" & CIDE.GetScriptDirectory(VTBase70.enumVBAScriptType.enuTradePlans, sModule) & "\" & GetFunctionName(sModule, nStep, nCondition))
    End Function

    ''' <summary>
    ''' Turns a long-side rule into its short-side mirror: each comparison turns round (&lt; and
    ''' &gt;, &lt;= and &gt;=) and High and Low trade places, e.g. "Close &gt; High(1)" becomes
    ''' "Close &lt; Low(1)". Applying it twice gives the rule back.
    ''' </summary>
    Public Shared Function InvertVBAFormula(ByVal sRule As String) As String
        If sRule Is Nothing Then Return Nothing
        Return Regex.Replace(sRule, "<>|<=|>=|<|>|\bHigh\b|\bLow\b", AddressOf InvertToken)
    End Function

    Private Shared Function InvertToken(ByVal oMatch As Match) As String
        Select Case oMatch.Value
            Case "<=" : Return ">="
            Case ">=" : Return "<="
            Case "<" : Return ">"
            Case ">" : Return "<"
            Case "High" : Return "Low"
            Case "Low" : Return "High"
            Case Else : Return oMatch.Value
        End Select
    End Function

End Class
