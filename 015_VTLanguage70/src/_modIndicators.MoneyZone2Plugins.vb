' Exposes a set of indicator functions to the scripting language, each of which forwards its
' settings to PluginData and returns the Single array that comes back. Every function has the same
' shape: it packs the caller's settings, plus any fixed trailing values, into a new Single array,
' passes that array with a plugin name string and a Boolean to PluginData, and returns the result
' unchanged. The attribute pair on each function ties it to a short code and a class path string.
' Where two functions share a class path, they split into a Long and a Short entry, and the Long
' one passes True while the Short one passes False. Failures go through an exception filter that
' lets FilterNativeException inspect the native exception pointers before anything is logged, and
' a caught failure makes the function return Nothing.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70.Utility
Imports VTBase70

Partial Public Module _modIndicators

#Region "Money Zone"
    ''' <summary>
    ''' Sends four settings in the fixed order size, unit, EOD lookback, real-time lookback. The
    ''' array carries no names, so position is the only thing that tells the values apart, and
    ''' reordering them here would silently swap their meanings. nUnit goes in as its numeric enum
    ''' value. The Integer lookbacks widen to Single, which holds every integer only up to
    ''' 16,777,216, so 16,777,217 would arrive as 16,777,216.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
     ), _
     Editor.CProperty("DVAP", "VTMoneyZone70.CDevelopingVolumeAtPrice", "Plugins", "", "Developing Volume At Price", "", Editor.CProperty.enuLongsShorts.Both _
     )> _
    Public Function DevelopingVolumeAtPrice(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        ' sPointer starts empty and is handed to FilterNativeException inside the catch filter.
        ' Whatever text it holds when the handler runs is appended to the logged stack trace under
        ' the native exception heading.
        Dim sPointer As String = String.Empty

        ' The When clause runs before the stack unwinds, which is why Marshal.GetExceptionPointers
        ' is called there, while the exception is still in flight. If FilterNativeException
        ' returns False, this Catch does not take the exception and it travels on to the caller.
        Try
            Return PluginData("Developing Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            ' The Catch fills Err.Number and Err.Description from ex, so they describe the same
            ' failure. After logging, control falls past End Try with no Return, so the function
            ' yields Nothing instead of an array, and callers must allow for that.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Takes the same four settings as DevelopingVolumeAtPrice but uses the plugin name "Volume At
    ''' Price" and adds a fixed fifth element. For example, VolumeAtPrice(0.25, unit, 10, 0) sends
    ''' {0.25, unit, 10, 0, 1}.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
     ), _
     Editor.CProperty("VAP", "VTMoneyZone70.CVolumeAtPrice", "Plugins", "", "Volume At Price", "", Editor.CProperty.enuLongsShorts.Both _
     )> _
    Public Function VolumeAtPrice(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, 1}) '<-- 1=Draw VAP Bar
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
#End Region

#Region "Money Zone 2"
    ''' <summary>
    ''' The plugin name passed is "Developing Value Line". The 2 appears only in the function name,
    ''' the short code and the class path string, and the array keeps the same four-element layout
    ''' as the Money Zone functions.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
     ), _
     Editor.CProperty("DVL2", "VTMoneyZoneTwo70.CDevelopingValueLine", "Plugins", "", "Developing Value Line Indicator", "", Editor.CProperty.enuLongsShorts.Both _
     )> _
    Public Function DevelopingValueLine2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Developing Value Line", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Adds nBoundary as the fifth element and a fixed 1 as the sixth, which the caller cannot
    ''' change. The boundary must stay ahead of the fixed value because the array is read by
    ''' position.
    ''' </summary>
    <Editor.CProperty("VL2", "VTMoneyZoneTwo70.CValueLine", "Plugins", "", "Value Line 2", "", Editor.CProperty.enuLongsShorts.Both _
    ), Editor.COTLanguageFunctions()> _
    Public Function ValueLine2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer _
                               , ByVal nBoundary As enuMoneyZoneBoundaries) As Single()

        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Value Line", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Upper and Lower share the plugin name "Developing Money Zone", the class path and an
    ''' identical four-element array. Here the Long attribute value goes with a True flag.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
     ), _
     Editor.CProperty("DMZ_Upper2", "VTMoneyZoneTwo70.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone 2", "", Editor.CProperty.enuLongsShorts.Long _
     )> _
    Public Function DevelopingMoneyZone_Upper2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Developing Money Zone", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Mirror of DevelopingMoneyZone_Upper2: the array is identical, but it passes False instead of
    ''' True and Short instead of Long. Any change to the argument list has to be made in both
    ''' functions to keep them matched.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
     ), _
     Editor.CProperty("DMZ_Lower2", "VTMoneyZoneTwo70.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone 2", "", Editor.CProperty.enuLongsShorts.Short _
     )> _
    Public Function DevelopingMoneyZone_Lower2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Developing Money Zone", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Six-element array ending in nBoundary and then a fixed 1; the Long attribute value goes with
    ''' True. MoneyZone_Upper2(0.5, unit, 20, 5, b) sends {0.5, unit, 20, 5, b, 1}.
    ''' </summary>
    <Editor.CProperty("MZ_Upper2", "VTMoneyZoneTwo70.CMoneyZone", "Plugins", "", "Money Zone 2", "", Editor.CProperty.enuLongsShorts.Long _
    ), Editor.COTLanguageFunctions()> _
    Public Function MoneyZone_Upper2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As enuMoneyZoneBoundaries) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Money Zone", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Same name, class path and array as MoneyZone_Upper2. The Short attribute value and the False
    ''' flag are the only differences.
    ''' </summary>
    <Editor.CProperty("MZ_Lower2", "VTMoneyZoneTwo70.CMoneyZone", "Plugins", "", "Money Zone 2", "", Editor.CProperty.enuLongsShorts.Short _
    ), Editor.COTLanguageFunctions()> _
    Public Function MoneyZone_Lower2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer, ByVal nBoundary As enuMoneyZoneBoundaries) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Money Zone", False, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Builds exactly the same call as DevelopingVolumeAtPrice, with the same plugin name and the
    ''' same array. The two differ only in their short codes and class path strings, so the same
    ''' arguments produce the same PluginData request.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
    ), _
    Editor.CProperty("DVAP2", "VTMoneyZoneTwo70.CDevelopingVolumeAtPrice", "Plugins", "", "Developing Volume At Price 2", "", Editor.CProperty.enuLongsShorts.Both _
    )> _
    Public Function DevelopingVolumeAtPrice2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit, ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Developing Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Unlike VolumeAtPrice, this inserts nBoundary at index 4 and moves the fixed 1 to index 5.
    ''' VolumeAtPrice2(0.25, unit, 10, 0, b) sends {0.25, unit, 10, 0, b, 1}, six elements against
    ''' five.
    ''' </summary>
    <Editor.CProperty("VAP2", "VTMoneyZoneTwo70.CVolumeAtPrice", "Plugins", "", "Volume At Price 2",
    "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()>
    Public Function VolumeAtPrice2(ByVal fSize As Single, ByVal nUnit As enuMoneyZoneUnit,
                                   ByVal nLookbackEOD As Integer, ByVal nLookbackRT As Integer,
                                   ByVal nBoundary As enuMoneyZoneBoundaries) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Volume At Price", True, New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, nBoundary, 1})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf &
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
#End Region

#Region "Hurst"
    ''' <summary>
    ''' Mixes Integer and Single settings in one Single array: nPeriods, nInterpolationBars and
    ''' nType widen to Single, and a fixed -1 closes the array. With the Long attribute value it
    ''' passes True, so HurstShiftedMA_Upper(20, 1.5, 0.2, 3, 0) sends {20, 1.5, 0.2, 3, 0, -1} with
    ''' True.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
   ), _
   Editor.CProperty("HSMA_Upper", "VTHurstCycleTrader70.CShiftedMA", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Long _
   )> _
    Public Function HurstShiftedMA_Upper(ByVal nPeriods As Integer, ByVal fShift As Single, ByVal fOffset As Single, ByVal nInterpolationBars As Integer, ByVal nType As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Shifted Moving Average Envelope", True, New Single() {nPeriods, fShift, fOffset, nInterpolationBars, nType, -1})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Identical array to HurstShiftedMA_Upper, including the trailing -1; only the False flag and
    ''' the Short attribute value differ.
    ''' </summary>
    <Editor.CProperty("HSMA_Lower", "VTHurstCycleTrader70.CShiftedMA", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Short _
    ), Editor.COTLanguageFunctions()> _
    Public Function HurstShiftedMA_Lower(ByVal nPeriods As Integer, ByVal fShift As Single, ByVal fOffset As Single, ByVal nInterpolationBars As Integer, ByVal nType As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Shifted Moving Average Envelope", False, New Single() {nPeriods, fShift, fOffset, nInterpolationBars, nType, -1})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
#End Region

#Region "ARM Support"
    ''' <summary>
    ''' Takes no settings and passes Nothing rather than an empty array, so no parameter array at
    ''' all reaches PluginData for this indicator. The flag is True.
    ''' </summary>
    <Editor.CProperty("MTI", "VTARMSupport70.CMarketIndicator", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both), Editor.COTLanguageFunctions()> _
    Public Function MarketTimingIndicator() As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Market Timing Indicator", True, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Five settings passed in declared order, with no fixed tail. The Long entry passes True.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
    ), _
    Editor.CProperty("HLLH_Long", "VTARMSupport70.CHigherLow", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Long _
    )> _
    Public Function HigherLow_Long(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal fAnchor As Single, ByVal nLookback As Integer, ByVal fMinimumHump As Single) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Higher Low Indicator", True, New Single() {fSensitivity, nATRPeriods, fAnchor, nLookback, fMinimumHump})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Builds the same array as HigherLow_Long; False and the Short attribute value are the only
    ''' differences.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
     ), _
     Editor.CProperty("HLLH_Short", "VTARMSupport70.CHigherLow", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Short _
     )> _
    Public Function HigherLow_Short(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal fAnchor As Single, ByVal nLookback As Integer, ByVal fMinimumHump As Single) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Higher Low Indicator", False, New Single() {fSensitivity, nATRPeriods, fAnchor, nLookback, fMinimumHump})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Sends a single-element array {nPeriods}. The flag passed is False, unlike every other Both
    ''' entry in this module, which passes True.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
     ), _
     Editor.CProperty("R2VRatio", "VTARMSupport70.CR2VRatio", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both _
     )> _
    Public Function R2V(ByVal nPeriods As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("R2V Ratio", False, New Single() {nPeriods})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
#End Region

#Region "Wavetrader"
    ''' <summary>
    ''' Three settings {fSensitivity, nATRPeriods, nCount} with True. WT_LH and WT_LL build
    ''' identical arrays and differ only in plugin name and class path.
    ''' </summary>
    <Editor.CProperty("WT_LH", "VTWaveTrader70.CDevLastHigh", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both _
    ), Editor.COTLanguageFunctions()> _
    Public Function WT_LH(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCount As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("WaveTrader Last High", True, New Single() {fSensitivity, nATRPeriods, nCount})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of WT_LH for the last low, with the same three-element shape and the same True
    ''' flag.
    ''' </summary>
    <Editor.CProperty("WT_LL", "VTWaveTrader70.CDevLastLow", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both _
    ), Editor.COTLanguageFunctions()> _
    Public Function WT_LL(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCount As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("WaveTrader Last Low", True, New Single() {fSensitivity, nATRPeriods, nCount})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Takes only two settings, sensitivity and ATR periods, with no count, so the array is shorter
    ''' than those for WT_LH and WT_LL.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
     ), _
     Editor.CProperty("WT_ZZ", "VTWaveTrader70.CWTZigZag", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both _
     )> _
    Public Function WT_ZZ(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("WaveTrader ZigZag", True, New Single() {fSensitivity, nATRPeriods})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
#End Region

#Region "Volume Systems 2"
    ''' <summary>
    ''' Two Integer settings, widened to Single in order {nPeriods, nSmoothing}, passed with True.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
     ), _
     Editor.CProperty("VFO", "VTVolumeSystemsTwo70.CVolumeFlowOscillator", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both _
     )> _
    Public Function VFO(ByVal nPeriods As Integer, ByVal nSmoothing As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Volume Flow Oscillator", True, New Single() {nPeriods, nSmoothing})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Appends a fixed 0 as the fourth element after the three caller settings. VHI(14, 3, 2.0)
    ''' sends {14, 3, 2.0, 0}.
    ''' </summary>
    <Editor.CProperty("VHI", "VTVolumeSystemsTwo70.CVolumeHeatIndicator", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both _
    ), Editor.COTLanguageFunctions()> _
    Public Function VHI(ByVal nPeriods As Integer, ByVal nSmoothing As Integer, ByVal fBandwidth As Single) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Volume Heat Indicator", True, New Single() {nPeriods, nSmoothing, fBandwidth, 0})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
    ''' <summary>
    ''' Sends a single-element array {nPeriods} with True. A caught failure returns Nothing, as in
    ''' every other function in this module.
    ''' </summary>
    <Editor.COTLanguageFunctions( _
     ), _
     Editor.CProperty("VWMA", "VTVolumeSystemsTwo70.CVolWeightedMA", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both _
     )> _
    Public Function VWMA(ByVal nPeriods As Integer) As Single()
        Dim sPointer As String = String.Empty

        Try
            Return PluginData("Volume Weighted Moving Average", True, New Single() {nPeriods})
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sPointer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPointer, False)
        End Try
    End Function
#End Region

End Module
