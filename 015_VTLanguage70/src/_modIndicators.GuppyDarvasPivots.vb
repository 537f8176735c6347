' Exposes a set of chart indicators to the scripting language as functions that each return a
' Single array, by forwarding a fixed plugin or indicator name, a Boolean flag and the caller's
' parameters to PluginData or IndicatorData. Each function follows the same shape: it packs its
' arguments into a Single array in declared order, returns whatever the data call produces, and
' wraps the call in a filtered Try. No state is shared between the functions and they may be
' called in any order. Option Strict Off lets Integer, Boolean and enum values go into the Single
' arrays without explicit conversion.
Option Strict Off
Option Explicit On

Imports VT.Base

Imports VTBase70
Imports VTBase70.modDataRetriever
Imports VTEditor70.SourceCodeEditor
Imports VTEditor70.modEditor

Partial Public Module _modIndicators

    <Editor.COTLanguageFunctions, Editor.CProperty("GASep", "VTGMMA70.CGASepInd", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function GASeparation(ByVal nPeriod1 As Integer, ByVal nPeriod2 As Integer, ByVal nPeriod3 As Integer) As Single()

        ' This buffer is handed to FilterNativeException inside the When clause, and its contents
        ' are appended after the native-exception heading in the log text; if nothing is written
        ' to it, the log ends with that heading.
        Dim sErrDetails As String = String.Empty

        Try
            ' Integer parameters widen to Single, which holds whole numbers exactly only up to
            ' 16,777,216. For example, a period of 16,777,217 arrives as 16,777,216.
            Return PluginData("GA Separation", True, New Single() {nPeriod1, nPeriod2, nPeriod3})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            ' The Catch block is entered only when the filter returns True; otherwise the
            ' exception passes to the caller unlogged. Calling Marshal.GetExceptionPointers in the
            ' When clause runs it before the stack unwinds. After logging, no Return executes, so
            ' the function yields Nothing and callers must cope with a missing array.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function


    ''' <summary>
    ''' GMMADivergence_Upper and GMMADivergence_Lower ask for the same plugin name and differ only
    ''' in the Boolean flag. The attribute marks the True call as Long and the False call as Short.
    ''' </summary>
    <Editor.CProperty("GMMAD_Upper", "VTGMMA70.CGMMADInd", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Long), Editor.COTLanguageFunctions()>
    Public Function GMMADivergence_Upper() As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' No parameter array is passed here, so the plugin runs with whatever defaults
            ' PluginData applies when none are given.
            Return PluginData("GMMAD Indicator", True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("GMMAD_Lower", "VTGMMA70.CGMMADInd", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Short), Editor.COTLanguageFunctions()>
    Public Function GMMADivergence_Lower() As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' Same plugin as the Upper variant with the flag set to False; keep the name strings
            ' identical or the two sides will read different plugins.
            Return PluginData("GMMAD Indicator", False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("GMMAOsc", "VTGMMA70.CGMMAOscilattor", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()>
    Public Function GMMAOscillator(ByVal nPeriod As Integer) As Single()

        Dim sErrDetails As String = String.Empty

        Try
            ' A one-element array carries the single period through unchanged.
            Return PluginData("GMMA Oscillator", True, New Single() {nPeriod})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions, Editor.CProperty("GMMA", "VTGMMA70.CGMMAInd", "", "", "", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function GMMA() As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' No parameters are sent, unlike the other GMMA entry points, which send one or three
            ' periods.
            Return PluginData("GMMA", True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions, Editor.CProperty("DarvasDalriza", "VTDBox70.CDANInd", "", "", "", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function DarvasDalriza(ByVal fWarningLinePercent As Single) As Single()

        Dim sErrDetails As String = String.Empty

        Try
            ' The percentage is forwarded as given, with no scaling. A value of 5 arrives as 5,
            ' not 0.05.
            Return PluginData("Darvas Box Dalriza", True, New Single() {fWarningLinePercent})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions, Editor.CProperty("DarvasClassic", "VTDBox70.CDARInd", "", "", "", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function DarvasClassic(ByVal fWarningLinePercent As Single) As Single()

        Dim sErrDetails As String = String.Empty

        Try
            ' Shares the warning-percent layout with DarvasDalriza and differs only in the plugin
            ' name string.
            Return PluginData("Darvas Box Classic", True, New Single() {fWarningLinePercent})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("DBCSR", "VTDBox70.CDSRInd", "", "", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()>
    Public Function DarvasClassicSR(ByVal fWarningLinePercent As Single) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' VB string literals have no escape sequences, so the backslash is a literal character
            ' in the plugin name and must match it exactly.
            Return PluginData("Darvas Box Classic Support\Resistance", True, New Single() {fWarningLinePercent})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("DBCR", "VTDBox70.CDSRIndResistance", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()>
    Public Function DarvasBoxClassicResistance(ByVal fWarningLinePercent As Single) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' The Resistance and Support variants both pass False and the same one-element layout;
            ' only the plugin name tells them apart.
            Return PluginData("Darvas Box Classic Resistance", False, New Single() {fWarningLinePercent})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions, Editor.CProperty("DBCS", "VTDBox70.CDSRIndSupport", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function DarvasBoxClassicSupport(ByVal fWarningLinePercent As Single) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' Mirrors DarvasBoxClassicResistance with a different plugin name.
            Return PluginData("Darvas Box Classic Support", False, New Single() {fWarningLinePercent})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions, Editor.CProperty("FVEO", "VTFVE70.CFVEOscillator", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function FVEOscillator(ByVal nPeriods As Integer) As Single()

        Dim sErrDetails As String = String.Empty

        Try
            ' The period count is the only parameter, sent as a one-element array.
            Return PluginData("FVE Oscillator", False, New Single() {nPeriods})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions, Editor.CProperty("WoodiesCCI", "VTWoodiesCCI70.CWoodiesCCI", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function WoodiesCCI(ByVal nCCIPeriods As Integer, ByVal nTrendPeriods As Integer, ByVal nLSMAPeriods As Integer, ByVal nTCCIPeriods As Integer) As Single()

        Dim sErrDetails As String = String.Empty

        Try
            ' The four periods are positional. Reordering the arguments here would silently feed,
            ' for example, the trend period into the slot the plugin reads as the CCI period.
            Return PluginData("Woodies CCI", False, New Single() {nCCIPeriods, nTrendPeriods, nLSMAPeriods, nTCCIPeriods})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("FLOOR_PIV", "", "Indicator", "0", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()>
    Public Function FloorPivot(ByVal nLevel As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' Level 6 is folded into 0 before the call, so FloorPivot(6) and FloorPivot(0) send
            ' the same request. Every other value, including negatives and numbers above 6, passes
            ' through unchanged.
            If nLevel = 6 Then nLevel = 0
            ' This goes through IndicatorData with a class-name string rather than PluginData with
            ' a display name. Under Option Strict Off the literal True converts to -1 in the
            ' Single array, so FloorPivot(2) sends {2, -1}.
            Return IndicatorData("VTIndi70.CFloorPivot", False, New Single() {nLevel, True})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("FLOOR_PIVD", "", "Indicator", "0", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()>
    Public Function FloorPivotDaily(ByVal nLevel As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' Applies the same 6-to-0 fold as FloorPivot, so the two functions accept identical
            ' level values and differ only in the indicator class string.
            If nLevel = 6 Then nLevel = 0
            Return IndicatorData("VTIndi70.CFloorPivotDaily", False, New Single() {nLevel, True})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions, Editor.CProperty("CamPivot", "VTCamPivot70.CindCamPivot", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function CamPivot(ByVal nLevel As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' Delegates to the three-argument overload with both flags False, which become 0 in
            ' the array, so CamPivot(3) sends {3, 0, 0}. The inner call has its own handler; this
            ' outer handler only sees exceptions the inner filter declined to catch, and then runs
            ' the filter a second time.
            Return CamPivot(nLevel, False, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("CamPivot", "VTCamPivot70.CindCamPivot", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions>
    Public Function CamPivot(ByVal nLevel As Integer, ByVal bShowCurrent As Boolean, ByVal bShowFirstSecond As Boolean) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' Each Boolean converts to -1 for True and 0 for False. For example, CamPivot(3, True,
            ' False) sends {3, -1, 0}.
            Return PluginData("CamPivot", False, New Single() {nLevel, bShowCurrent, bShowFirstSecond})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions, Editor.CProperty("TTLong", "VTTurtle70.CLongTurtleInd", "Plugins", "", "Turtle Trade Long Indicator", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function LongTurtleProfit(ByVal nEntryPeriods As Integer, ByVal nExitPeriods As Integer, ByVal fStopLevel As Single, ByVal nATRPeriods As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' The stop level is a Single and is sent without conversion, while the three period
            ' counts widen from Integer. The long and short turtle functions use the same
            ' four-slot layout in the same order.
            Return PluginData("Turtle Trade Long Indicator", False, New Single() {nEntryPeriods, nExitPeriods, fStopLevel, nATRPeriods})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("TTShort", "VTTurtle70.CShortTurtleInd", "Plugins", "", "Turtle Trade Short Indicator", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions>
    Public Function ShortTurtleProfit(ByVal nEntryPeriods As Integer, ByVal nExitPeriods As Integer, ByVal fStopLevel As Single, ByVal nATRPeriods As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' Identical to LongTurtleProfit apart from the plugin name, so any change to the
            ' parameter order must be made in both.
            Return PluginData("Turtle Trade Short Indicator", False, New Single() {nEntryPeriods, nExitPeriods, fStopLevel, nATRPeriods})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("DVL", "VTMoneyZone70.CDevelopingValueLine", "Plugins", "", "Developing Value Line Indicator", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions>
    Public Function DevelopingValueLine(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' CInt turns the enum into its underlying integer, which then widens to Single. This
            ' places the unit code in the second slot between the size and the two lookbacks.
            Return PluginData("Developing Value Line", True, New Single() {fSize, CInt(nUnit), nLookbackEOD, nLookbackRT})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions, Editor.CProperty("VL", "VTMoneyZone70.CValueLine", "Plugins", "", "Value Line", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function ValueLine(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' A constant 1 is appended as a fifth element. The developing variants send only four
            ' elements, so the two families are not interchangeable in their array length.
            Return PluginData("Value Line", True, New Single() {fSize, CInt(nUnit), nLookbackEOD, nLookbackRT, 1})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.COTLanguageFunctions, Editor.CProperty("DMZ_Upper", "VTMoneyZone70.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone", "", Editor.CProperty.enuLongsShorts.Long)>
    Public Function DevelopingMoneyZone_Upper(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' The upper band passes True with the same four-element layout as the lower band.
            Return PluginData("Developing Money Zone", True, New Single() {fSize, CInt(nUnit), nLookbackEOD, nLookbackRT})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("DMZ_Lower", "VTMoneyZone70.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone", "", Editor.CProperty.enuLongsShorts.Short), Editor.COTLanguageFunctions>
    Public Function DevelopingMoneyZone_Lower(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' Only the flag differs from DevelopingMoneyZone_Upper, which requests the same plugin
            ' name and parameters.
            Return PluginData("Developing Money Zone", False, New Single() {fSize, CInt(nUnit), nLookbackEOD, nLookbackRT})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("MZ_Upper", "VTMoneyZone70.CMoneyZone", "Plugins", "", "Money Zone", "", Editor.CProperty.enuLongsShorts.Long), Editor.COTLanguageFunctions>
    Public Function MoneyZone_Upper(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' Like ValueLine, this sends the trailing constant 1 that the developing money zone
            ' functions omit.
            Return PluginData("Money Zone", True, New Single() {fSize, CInt(nUnit), nLookbackEOD, nLookbackRT, 1})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

    <Editor.CProperty("MZ_Lower", "VTMoneyZone70.CMoneyZone", "Plugins", "", "Money Zone", "", Editor.CProperty.enuLongsShorts.Short), Editor.COTLanguageFunctions>
    Public Function MoneyZone_Lower(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sErrDetails As String = String.Empty

        Try
            ' The same five-element array as MoneyZone_Upper is sent, with the flag set to False
            ' to select the Short side named in the attribute.
            Return PluginData("Money Zone", False, New Single() {fSize, CInt(nUnit), nLookbackEOD, nLookbackRT, 1})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDetails)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrDetails, False)
        End Try
    End Function

End Module
