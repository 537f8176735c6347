Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Names and objects of the compiled trade plan rules (one Boolean script function per step and
''' condition). The script host is not part of this program (goIDE stays Nothing), so no rule
''' function is handed out and a condition's script test takes its failure path.
''' </summary>
Public Class CVBAUtils

    Private Const NO_HOST As String = "The script host is not part of this program, so script rules cannot be compiled."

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

        sModule = ModuleName(nMode, sSymbol, sCountry, sExchange, nSymbolType)
        Return New CVBAFuncBool(ModuleFolder(sModule) & "\" & GetFunctionName(sModule, nStep, nCondition))
    End Function

    ''' <summary>
    ''' Compiles the rules of the plan's script conditions into the plan's module. True when the plan
    ''' has no rule; without a script host a plan with rules fails with the reason in sError.
    ''' </summary>
    Public Shared Function CompilePlan(ByVal nMode As VTBase70.enuMode, ByVal oTradePlan As VTBase70.ITradePlan, ByRef sError As String) As Boolean
        For Each oStep As VTBase70.ITradeStep In oTradePlan.Steps
            For Each oCondition As VTBase70.ITradeCondition In oStep.Conditions
                If Not String.IsNullOrEmpty(oCondition.VBARule) AndAlso goIDE Is Nothing Then
                    sError = NO_HOST
                    Return False
                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Compiles the rule of one condition being edited. Without a script host it fails with the
    ''' reason in sError.
    ''' </summary>
    Public Shared Function CompileScript(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal sScript As String, ByRef sError As String) As Boolean
        If goIDE Is Nothing Then
            sError = NO_HOST
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes the compiled rules of one plan's module.
    ''' </summary>
    Public Shared Sub DeleteAllVBAFiles(ByVal nMode As VTBase70.enuMode, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType)
        Dim sFolder As String = ModuleFolder(ModuleName(nMode, sSymbol, sCountry, sExchange, nSymbolType))

        If Directory.Exists(sFolder) Then Directory.Delete(sFolder, True)
    End Sub

    ''' <summary>
    ''' Deletes the compiled rules of every plan.
    ''' </summary>
    Public Shared Sub CleanVBADirectory()
        Dim sFolder As String = VTUtility70.AppPath() & "\VBA" & CIDE.GetScriptDirectory(VTBase70.enumVBAScriptType.enuTradePlans, String.Empty)

        If Directory.Exists(sFolder) Then Directory.Delete(sFolder, True)
    End Sub

    ''' <summary>
    ''' The module of a plan's rules, e.g. "_1_IBM_US_NYSE_1" for a plan of IBM in real mode.
    ''' </summary>
    Private Shared Function ModuleName(ByVal nMode As VTBase70.enuMode, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType) As String
        Return "_" & CStr(CInt(nMode)) & "_" & sSymbol & "_" & sCountry & "_" & sExchange & "_" & CStr(CInt(nSymbolType))
    End Function

    Private Shared Function ModuleFolder(ByVal sModule As String) As String
        Return VTUtility70.AppPath() & "\VBA" & CIDE.GetScriptDirectory(VTBase70.enumVBAScriptType.enuTradePlans, sModule)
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
