' These functions are exposed to a scripting language and return one Single per bar of SymbolData,
' so SymbolData must be loaded before any of them is called. The plugin and SDK functions look up
' an indicator name in CLanguageLib.mcolIndicators to get a ProgID and create the indicator with
' gdelCreatePlottable. They then copy the parameters in, call GetEntryFilterData and return the
' cleaned long or short array. The time functions build filters in which -1 means true and 0 means
' false, or they return one date part per bar. Exceptions that pass FilterNativeException are
' logged, and the function then ends returning Nothing.
Imports VTBase70
Imports Editor
Imports VTIndi70

Partial Public Module _modIndicators

#Region "Plugins"

   ''' <summary>
   ''' Both periods are widened to Single for the generic parameter array, and bLong is True, so the
   ''' long-side output of the indicator is returned.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("VWMACD", "VTVolumeSystemsTwo70.CVolWeightedMACD", "Plugins", "", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function VWMACD(ByVal nShortPeriods As Integer, ByVal nLongPeriods As Integer) As Single()
      Dim sStackTrace As String = String.Empty
      Try

         ' The name must match a key in mcolIndicators. If it does not, PluginData flags a failure
         ' and returns a zero array.
         Return PluginData("Volume Weighted MACD", True, New Single() {nShortPeriods, nLongPeriods})

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         ' The When filter runs before the stack unwinds, so sStackTrace holds whatever native
         ' detail the filter left in it. If the filter returns False, the exception propagates
         ' instead of being logged here.
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' The single count is passed as the only parameter, and the long-side output is returned.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("G-CBL", "VTGuppyTwo70.CGuppyCBL", "Plugins", "", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function GuppyCBL(ByVal nCount As Integer) As Single()
      Dim sStackTrace As String = String.Empty
      Try

         Return PluginData("Guppy CBL", True, New Single() {nCount})

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function


   ''' <summary>This routine is called by plugins such as VWMACD and G-CBL.</summary>
   Private Function PluginData(ByVal sIndicatorName As String, ByVal bLong As Boolean, Optional ByVal afParam() As Single = Nothing) As Single()
      'if mcolIndicators contains key then get from IndicatorData() 
      If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
         ' Each value in mcolIndicators is the ProgID used to create the indicator.
         Dim sProgID As String = CStr(CLanguageLib.mcolIndicators.Item(sIndicatorName))
         Return IndicatorData(sProgID, bLong, afParam)
      Else
         ' An unknown name still yields an array of NumRec zeros, so callers always get one value
         ' per bar along with the failure flag.
         _SetVBAFailure(True)
         Return New Single(0 To SymbolData.NumRec - 1) {}
      End If
   End Function


   ''' <summary>
   ''' Parameters are copied by position. If afParam has at least NumParameters entries, the first
   ''' NumParameters are used and extras are ignored. If it has fewer and the ProgID contains
   ''' VTMoneyZoneTwo, the leading values fill the leading slots and the last value goes to the last
   ''' slot. For example, with 4 parameters and 3 values, slots 0 and 1 get values 0 and 1, slot 3
   ''' gets value 2, and slot 2 keeps its default. Otherwise no parameter is set.
   ''' </summary>
   Private Function IndicatorData(ByVal sProgID As String, ByVal bLong As Boolean, ByVal afParam() As Single) As Single()
      Dim iIndicator As CIndicatorBase = gdelCreatePlottable(sProgID)
      If Not afParam Is Nothing Then
         If iIndicator.NumParameters <= afParam.Length Then
            For i As Integer = 0 To iIndicator.NumParameters - 1
               iIndicator.ParameterValue(i) = afParam(i)
            Next
         ElseIf sProgID.IndexOf("VTMoneyZoneTwo") >= 0 Then   ' well I promised they would work as originally built!
            For i As Integer = 0 To afParam.Length - 2
               iIndicator.ParameterValue(i) = afParam(i)
            Next
            iIndicator.ParameterValue(iIndicator.NumParameters - 1) = afParam(afParam.Length - 1)
         End If
      End If
      Dim adLong() As Single
      Dim adShort() As Single
      Dim bTime As Boolean

      ' GetEntryFilterData fills adLong, adShort and bTime. Only the side selected by bLong is
      ' used, and bTime is ignored. A False result is treated as failure.
      If iIndicator.GetEntryFilterData(SymbolData, New VTIndi70.CIndicatorLib(), adLong, adShort, bTime) Then

         If bLong Then
            ' CleanData works on the chosen array in place before it is returned. The other side
            ' is left untouched.
            VTIndi70.CIndicatorLib.CleanData(adLong)
            Return adLong
         Else
            VTIndi70.CIndicatorLib.CleanData(adShort)
            Return adShort
         End If
      Else
         ' This is the same fallback as an unknown name: the failure flag plus NumRec zeros.
         _SetVBAFailure(True)
         Return New Single(0 To SymbolData.NumRec - 1) {}

      End If

   End Function

#End Region

#Region "SDK Data"

   ''' <summary>
   ''' Carries one typed parameter value into SDKData. sValue is read for string and enum parameters
   ''' and nValue for all others. nType is stored, but SDKData takes the type from the indicator
   ''' itself.
   ''' </summary>
   Public Structure ParameterInfo
      Dim nType As enuParamType
      Dim sName As String
      Dim sValue As String
      Dim nValue As Single

      ''' <summary>
      ''' Only the name and type are set here. sValue stays Nothing and nValue stays 0 until the
      ''' caller assigns them.
      ''' </summary>
      Public Sub New(ByVal sName As String, ByVal nType As enuParamType)
         Me.sName = sName
         Me.nType = nType
      End Sub
   End Structure

   ' Used right now by SDK indicators
   Public Function SDKData(ByVal sIndicatorName As String, ByVal bLong As Boolean, ByVal atParam() As ParameterInfo) As Single()
      Dim sStackTrace As String = String.Empty

      Try

         ' This follows the PluginData path but with typed parameters. atParam must hold at least
         ' NumParameters entries, in the indicator's own parameter order.
         If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            Dim i As Integer
            Dim sProgID As String = CStr(CLanguageLib.mcolIndicators.Item(sIndicatorName))
            Dim iIndicator As CIndicatorBase = gdelCreatePlottable(sProgID)
            ' The indicator's declared type for each slot decides which field of the ParameterInfo
            ' is read.
            For i = 0 To iIndicator.NumParameters - 1
               If iIndicator.ParameterType(i) = enuParamType.enuParamTypeString Then
                  iIndicator.ParameterValueString(i) = atParam(i).sValue
               ElseIf iIndicator.ParameterType(i) = enuParamType.enuParamTypeEnum Then
                  iIndicator.ParameterValueEnum(i) = atParam(i).sValue
               Else
                  iIndicator.ParameterValue(i) = atParam(i).nValue
               End If
            Next
            Dim adLong() As Single
            Dim adShort() As Single
            Dim bTime As Boolean

            If iIndicator.GetEntryFilterData(SymbolData, New VTIndi70.CIndicatorLib(), adLong, adShort, bTime) Then
               If bLong Then
                  VTIndi70.CIndicatorLib.CleanData(adLong)
                  Return adLong
               Else
                  VTIndi70.CIndicatorLib.CleanData(adShort)
                  Return adShort
               End If
            End If
         End If

         ' Reached when the name is unknown or when GetEntryFilterData returns False. Both cases
         ' flag a failure and return NumRec zeros.
         _SetVBAFailure(True)
         Return New Single(0 To SymbolData.NumRec - 1) {}

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

#End Region

#Region "Time AfterTime, BeforeTime, Bar Times"

   ''' <summary>
   ''' Marks every bar whose time of day is at or after nHour:nMinutes, ignoring the date. With 9,
   ''' 30, a bar at 9:30 gets -1 and a bar at 9:29 gets 0.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("AfterTime", "", "Time", "9, 30", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function AfterTime(ByVal nHour As Integer, ByVal nMinutes As Integer) As Single()
      Dim sStackTrace As String = String.Empty
      Try
         Dim tsAfter As New TimeSpan(nHour, nMinutes, 0)
         ' A new Single array starts at zero, so every bar not set below reads as false.
         Dim adFilter(0 To SymbolData.NumRec - 1) As Single
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            If adTimes(i).TimeOfDay >= tsAfter Then
               adFilter(i) = -1 'true
            End If
         Next
         Return adFilter

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' The test is strictly less than. With 9, 30, a bar at 9:29 gets -1 and a bar at 9:30 gets 0.
   ''' For the same arguments this is the exact complement of AfterTime.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("BeforeTime", "", "Time", "9, 30", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function BeforeTime(ByVal nHour As Integer, ByVal nMinutes As Integer) As Single()
      Dim sStackTrace As String = String.Empty
      Try
         Dim tsBefore As New TimeSpan(nHour, nMinutes, 0)
         Dim adFilter(0 To SymbolData.NumRec - 1) As Single
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            If adTimes(i).TimeOfDay < tsBefore Then
               adFilter(i) = -1 'true
            End If
         Next
         Return adFilter
      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' For each bar, the session open comes from the daily trade period through MakeTradeDate. The
   ''' bar is marked when its time of day minus the offset is at or after the open. With an open of
   ''' 9:30 and arguments 0, 30, a bar at 10:00 gives 9:30, which passes, and 9:59 gives 9:29, which
   ''' stays 0.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("AfterSessionOpen", "", "Time", "0, 30", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function AfterSessionOpen(ByVal nHourAfter As Integer, _
                                    ByVal nMinutesAfter As Integer) As Single()

      Dim sStackTrace As String = String.Empty
      Try
         Dim iCalendar As INSTradePeriodPC = SymbolData.TradePeriod(enuPeriodicity.enuPeriodDaily, 1)
         Dim tsAfterOpenGroup As New TimeSpan(nHourAfter, nMinutesAfter, 0)
         Dim dtOpen As Date
         Dim adTradeOpen(0 To SymbolData.NumRec - 1) As Single
         Dim tsTradeOpen As TimeSpan
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            dtOpen = iCalendar.MakeTradeDate(adTimes(i))
            ' Only the hour and minute of the open are kept, so any seconds in it are dropped
            ' before comparing.
            tsTradeOpen = New TimeSpan(dtOpen.Hour, dtOpen.Minute, 0)
            ' For early bars the subtraction can go below zero. Such values compare below any open
            ' and stay 0.
            If (adTimes(i).TimeOfDay.Subtract(tsAfterOpenGroup)) >= tsTradeOpen Then
               adTradeOpen(i) = -1
            End If
         Next
         Return adTradeOpen

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' The session close comes from MakeCloseDate. A bar is marked when its time plus the offset is
   ''' strictly before the close. With a close of 16:00 and arguments 0, 30, a bar at 15:29 gives
   ''' 15:59 and gets -1, while 15:30 gives 16:00 and gets 0.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("BeforeSessionClose", "", "Time", "0, 30", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function BeforeSessionClose(ByVal nHourPrior As Integer, ByVal nMinutePrior As Integer) As Single()
      Dim sStackTrace As String = String.Empty
      Try
         Dim iCalendar As INSTradePeriodPC = SymbolData.TradePeriod(enuPeriodicity.enuPeriodDaily, 1)
         Dim tsBeforeTradeGroup As New TimeSpan(nHourPrior, nMinutePrior, 0)
         Dim dtClose As Date
         Dim adTradeClose(0 To SymbolData.NumRec - 1) As Single
         Dim tsTradeClose As TimeSpan
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            dtClose = iCalendar.MakeCloseDate(adTimes(i))
            tsTradeClose = New TimeSpan(dtClose.Hour, dtClose.Minute, 0)
            ' The TimeSpan sum is not wrapped at midnight. A late bar plus the offset can exceed
            ' 24 hours, and it then stays 0.
            If (adTimes(i).TimeOfDay.Add(tsBeforeTradeGroup)) < tsTradeClose Then
               adTradeClose(i) = -1
            End If
         Next
         Return adTradeClose

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the calendar year of each bar as a Single. Year values are held exactly at that size.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("BarYear", "", "Time", "", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function BarYear() As Single()
      Dim sStackTrace As String = String.Empty

      Try
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim adFilter(0 To SymbolData.NumRec - 1) As Single
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            adFilter(i) = adTimes(i).Year
         Next
         Return adFilter

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the month of each bar, from 1 to 12.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("BarMonth", "", "Time", "", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function BarMonth() As Single()
      Dim sStackTrace As String = String.Empty

      Try
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim adFilter(0 To SymbolData.NumRec - 1) As Single
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            adFilter(i) = adTimes(i).Month
         Next
         Return adFilter

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the day of the month of each bar, from 1 to 31.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("BarDayOfMonth", "", "Time", "", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function BarDayOfMonth() As Single()
      Dim sStackTrace As String = String.Empty

      Try
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim adFilter(0 To SymbolData.NumRec - 1) As Single
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            adFilter(i) = adTimes(i).Day
         Next
         Return adFilter

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the DayOfWeek enum value of each bar, with Sunday as 0 through Saturday as 6.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("BarDayOfWeek", "", "Time", "", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function BarDayOfWeek() As Single()
      Dim sStackTrace As String = String.Empty

      Try
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim adFilter(0 To SymbolData.NumRec - 1) As Single
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            adFilter(i) = adTimes(i).DayOfWeek
         Next
         Return adFilter

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the day of the year of each bar, from 1 to 366.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("BarDayOfYear", "", "Time", "", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function BarDayOfYear() As Single()
      Dim sStackTrace As String = String.Empty

      Try
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim adFilter(0 To SymbolData.NumRec - 1) As Single
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            adFilter(i) = adTimes(i).DayOfYear
         Next
         Return adFilter

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the hour of each bar on a 24-hour clock, from 0 to 23.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("BarHour", "", "Time", "", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function BarHour() As Single()
      Dim sStackTrace As String = String.Empty

      Try
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim adFilter(0 To SymbolData.NumRec - 1) As Single
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            adFilter(i) = adTimes(i).Hour
         Next
         Return adFilter

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' Returns the minute of each bar, from 0 to 59.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("BarMinute", "", "Time", "", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function BarMinute() As Single()
      Dim sStackTrace As String = String.Empty

      Try
         Dim adTimes() As Date = SymbolData.ArrDate
         Dim adFilter(0 To SymbolData.NumRec - 1) As Single
         Dim i As Integer
         For i = 0 To SymbolData.NumRec - 1
            adFilter(i) = adTimes(i).Minute
         Next
         Return adFilter

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

   ''' <summary>
   ''' For each bar, counts the bars since its session open. When a record exists at the open date,
   ''' the count is the difference in indices: an open at index 100 and a bar at index 105 give 5.
   ''' Otherwise the TBO difference in the chart's own periodicity is used.
   ''' </summary>
   <COTLanguageFunctions()> _
   <CProperty("NumBarsSinceOpen", "", "Time", "", "", "", CProperty.enuLongsShorts.Both)> _
   Public Function NumBarsSinceOpen() As Single()
      Dim sStackTrace As String = String.Empty

      Try
         With SymbolData
            ' iCalendar uses the chart's periodicity and compression and is needed only by the TBO
            ' fallback. iDayData is the daily period that supplies each bar's session open.
            Dim iCalendar As INSTradePeriodPC = .TradePeriod(.Periodicity, .Compression)
            Dim iDayData As INSTradePeriodPC = .TradePeriod(enuPeriodicity.enuPeriodDaily, 1)
            Dim adTimes() As Date = .ArrDate
            Dim adFilter(0 To .NumRec - 1) As Single
            Dim i As Integer
            Dim dtOpen As Date
            Dim iIndex As Integer
            For i = 0 To .NumRec - 1
               dtOpen = iDayData.MakeTradeDate(adTimes(i))
               ' A negative index means no record matches the open date exactly, so the count
               ' comes from the TBO difference instead.
               iIndex = .FindRecordByDate(dtOpen)
               If iIndex >= 0 Then
                  adFilter(i) = i - iIndex
               Else
                  'since Metastock data and intraday data differ sometimes by hours (typically minutes), 
                  ' subtract TBO from TBO
                  adFilter(i) = .TBO(i) - iCalendar.ConvertDateToTBO(dtOpen)
               End If
            Next
            Return adFilter
         End With

      Catch cEX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
         modOTError.LogError(cEX, Err.Number, Err.Description, cEX.StackTrace & vbNewLine & vbNewLine & _
                                                          "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
      End Try
   End Function

#End Region

End Module
