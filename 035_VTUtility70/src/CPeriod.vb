' Represents a bar timeframe as a periodicity plus a compression count, and translates it to and
' from text: labels in seven styles, a loose free-text parse, a sortable key and short field-name
' prefixes. GetDescription is the one source of label text. GetTimeframe parses by regenerating
' candidate labels through it and comparing them, so changing a label also changes what parses.
' Compare orders two periods, scaling daily-and-longer periodicities by a day count taken from
' goTradePeriodMgr. Most members log through the same filtered Catch and then fall out with their
' type's default value.
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modOTError
Imports VTBase70.modLocalize

''' <summary>
''' ComClass publishes the public members to COM clients under the class and interface identifiers
''' given here, and changing either identifier breaks callers bound to them. The class is both a
''' non-generic and a generic IComparer and also an IComparable, and all three entry points end in
''' the same Compare.
''' </summary>
<ComClass("B973C4D3-49A7-46E0-B910-51644C2202F7", "467DC8D7-4A36-42D0-A982-2AFD314D4EF2")> _
Public Class CPeriod
    Implements IComparer
    Implements System.Collections.Generic.IComparer(Of CPeriod)
    Implements IComparable


    ''' <summary>
    ''' Periodicity and compression together identify the timeframe. Compare, Key, FieldPrefix() and
    ''' every description getter read them, while Initialize, the description setters and the fuzzy
    ''' parsers write them directly.
    ''' </summary>
    Private mnPeriodicity As VTBase70.enuPeriodicity
    ''' <summary>
    ''' Held as a Short, so compression cannot leave the Short range. Key pads it to three digits,
    ''' which keeps string order equal to numeric order only from 0 to 999.
    ''' </summary>
    Private mnCompression As Short
    ''' <summary>
    ''' The two flags are independent of each other. Analyze reports them combined with Or, and its
    ''' setter overwrites both together.
    ''' </summary>
    Private mbAnalyzeStrategies As Boolean
    Private mbAnalyzePatterns As Boolean
    ''' <summary>
    ''' LastBars and MinRecs are only stored and returned by their properties; no other member of
    ''' this class reads or limits them.
    ''' </summary>
    Private mnLastBars As Integer
    Private mnMinRecs As Integer

    <Guid("7CFEC5E0-665F-49D0-8917-1325E3194BA7")> _
    Public Enum enuCPeriodDescription
        enuRegular
        enuRegularTL
        enuNiceCaseTL
        enuShort
        enuShortTL
        enuXShort
        enuXShortTL
    End Enum

    ''' <summary>
    ''' Returns a negative, zero or positive number for x ordered before, equal to or after y. Equal
    ''' periodicities compare by compression. Enum values at or below minutes compare by enum order
    ''' alone. Daily through yearly are first converted to a common count of daily bars and then
    ''' compared.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        Const PROCNAME As String = "CTimeframe.Compare"
        Dim sLocalString As String = String.Empty

        Dim Arg As Integer
        Dim lArg1 As Integer
        Dim lArg2 As Integer
        Dim oDayPeriod As VTBase70.INSTradePeriodPC
        Dim oWeekPeriod As VTBase70.INSTradePeriodPC
        Dim dtLastDayOfBaseYear As DateTime
        Dim dtCurrentTradeDay As DateTime
        Dim nNumTradeDaysBetween As Integer
        Dim CP1 As CPeriod, CP2 As CPeriod

        Try
            ' A fixed reference date, used only to measure through the trade period objects how
            ' many daily bars lie between it and the previous weekly trade date; that count scales
            ' the weekly and longer periods below.
            dtLastDayOfBaseYear = New DateTime(2009, 11, 22)
            ' Both arguments must be CPeriod instances; anything else raises ArgumentException
            ' with both values in its message. Or evaluates both TypeOf tests.
            If TypeOf x Is CPeriod = False Or TypeOf y Is CPeriod = False Then
                Throw New System.ArgumentException("Invalid object type (!=CPeriod).", x.ToString & "; " & y.ToString)
            End If
            CP1 = DirectCast(x, CPeriod)
            CP2 = DirectCast(y, CPeriod)

            ' With the same periodicity, compression alone decides as a plain difference, so 5
            ' minutes against 15 minutes returns -10, not -1; callers should rely only on the
            ' sign.
            If CP1.Periodicity = CP2.Periodicity Then
                Arg = CP1.Compression - CP2.Compression
                Return Arg
            Else
                ' If either side has an enum value at or below enuPeriodMinutes, the enum values
                ' alone decide and compression is ignored. A 1-minute and a 500-minute period
                ' therefore get the same sign against any daily period.
                If CP1.Periodicity <= VTBase70.enuPeriodicity.enuPeriodMinutes Or CP2.Periodicity <= VTBase70.enuPeriodicity.enuPeriodMinutes Then
                    Return CInt(CP1.Periodicity) - CInt(CP2.Periodicity)
                Else
                    ' Daily and weekly trade period objects with compression 1 are fetched from
                    ' goTradePeriodMgr each time this branch runs. They alone supply the day
                    ' count, so the scaling follows whatever calendar those objects apply.
                    oDayPeriod = goTradePeriodMgr(enuPeriodicity.enuPeriodDaily, 1)
                    oWeekPeriod = goTradePeriodMgr(enuPeriodicity.enuPeriodWeekly, 1)

                    ' MakeTradeDate turns the reference date into a trade date, and PrevTradeDate
                    ' on the weekly object steps back one weekly bar from it.
                    dtCurrentTradeDay = oWeekPeriod.PrevTradeDate(oWeekPeriod.MakeTradeDate(dtLastDayOfBaseYear))

                    ' The daily object counts daily bars between the reference trade date and that
                    ' previous weekly date. Math.Abs keeps the count positive whichever way
                    ' NumTradeBarsBetween orders its arguments, and the count serves as the
                    ' daily-bar length of one weekly step in the conversions below.
                    nNumTradeDaysBetween = Math.Abs(oDayPeriod.NumTradeBarsBetween(oWeekPeriod.MakeTradeDate(dtLastDayOfBaseYear), dtCurrentTradeDay))

                    ' Converts CP1 to a daily-bar equivalent. Daily uses its compression as is,
                    ' and weekly multiplies the count by compression. Monthly, quarterly and
                    ' yearly also multiply by the fixed factors 4.4 (rounded), 13 and 52. If the
                    ' count were 5, weekly 2 gives 10, monthly 1 gives Round(22.0) = 22 and yearly
                    ' 1 gives 260. A periodicity outside this chain leaves lArg1 at 0.
                    If CP1.Periodicity = VTBase70.enuPeriodicity.enuPeriodDaily Then
                        lArg1 = CP1.Compression
                    ElseIf CP1.Periodicity = VTBase70.enuPeriodicity.enuPeriodWeekly Then
                        lArg1 = nNumTradeDaysBetween * CP1.Compression
                    ElseIf CP1.Periodicity = VTBase70.enuPeriodicity.enuPeriodMonthly Then
                        lArg1 = Math.Round(nNumTradeDaysBetween * 4.4) * CP1.Compression
                    ElseIf CP1.Periodicity = VTBase70.enuPeriodicity.enuPeriodQuarterly Then
                        lArg1 = nNumTradeDaysBetween * 13 * CP1.Compression
                    ElseIf CP1.Periodicity = VTBase70.enuPeriodicity.enuPeriodYearly Then
                        lArg1 = nNumTradeDaysBetween * 52 * CP1.Compression
                    End If
                    ' Applies the same conversion to CP2, putting both sides on one scale. With a
                    ' count of 5, daily 7 gives 7 while weekly 2 gives 10, so weekly 2 ranks after
                    ' daily 7.
                    If CP2.Periodicity = VTBase70.enuPeriodicity.enuPeriodDaily Then
                        lArg2 = CP2.Compression
                    ElseIf CP2.Periodicity = VTBase70.enuPeriodicity.enuPeriodWeekly Then
                        lArg2 = nNumTradeDaysBetween * CP2.Compression
                    ElseIf CP2.Periodicity = VTBase70.enuPeriodicity.enuPeriodMonthly Then
                        lArg2 = Math.Round(nNumTradeDaysBetween * 4.4) * CP2.Compression
                    ElseIf CP2.Periodicity = VTBase70.enuPeriodicity.enuPeriodQuarterly Then
                        lArg2 = nNumTradeDaysBetween * 13 * CP2.Compression
                    ElseIf CP2.Periodicity = VTBase70.enuPeriodicity.enuPeriodYearly Then
                        lArg2 = nNumTradeDaysBetween * 52 * CP2.Compression
                    End If

                    ' Unlike the same-periodicity branch, this one returns only -1 or 1, or the
                    ' enum difference on a tie. With a count of 5, daily 5 and weekly 1 both
                    ' convert to 5, so the enum values break the tie.
                    If lArg1 > lArg2 Then
                        Arg = 1
                    ElseIf lArg1 = lArg2 Then
                        Arg = CInt(CP1.Periodicity) - CInt(CP2.Periodicity)
                    Else
                        Arg = -1
                    End If

                    Return Arg
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            ' Runs only when FilterNativeException accepts the exception; other exceptions
            ' propagate. After logging no Return executes, so the function yields 0 and the two
            ' periods look equal to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    Public Function Compare1(ByVal x As CPeriod, ByVal y As CPeriod) As Integer Implements System.Collections.Generic.IComparer(Of CPeriod).Compare

        Const PROCNAME As String = "CPeriod.Compare1"
        Dim sLocalString As String = String.Empty

        Dim lRet As Integer

        Try

            ' Delegates to the non-generic Compare, so the typed comparer shares its ordering and
            ' its error handling; a logged exception in either layer yields 0.
            lRet = Compare(x, y)
            Return lRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try

    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        Const PROCNAME As String = "CPeriod.CompareTo"
        Dim sLocalString As String = String.Empty

        Dim lRet As Integer

        Try

            ' Me is passed as x, so a positive result means this instance sorts after obj. An obj
            ' that is not a CPeriod is rejected inside Compare.
            lRet = Compare(Me, obj)
            Return lRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try

    End Function

    Public Shared Function GetDescription(ByVal oPeriod As CPeriod, ByVal nFormat As enuCPeriodDescription) As String

        Const PROCNAME As String = "CPeriod.GetPeriodDescription"
        Dim sLocalString As String = String.Empty

        Dim sRet As String

        Try

            ' Reads Periodicity and Compression from oPeriod and hands them to the full overload.
            ' A Nothing period fails inside the Try and goes to the filtered Catch.
            sRet = CPeriod.GetDescription(oPeriod.Periodicity, oPeriod.Compression, nFormat)
            Return sRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds a timeframe label from periodicity, compression and style. Each style has one text
    ''' per periodicity, with a singular form when compression is 1 or less and a counted form
    ''' otherwise; enuRegular gives, for example, "1 MINUTE", "5 MINUTES", "DAILY" or "3 WEEKS".
    ''' Periodicities not listed, including enuPeriodInvalid, give "UNKNOWN" in every style.
    ''' GetTimeframe regenerates these exact texts to parse, so each label must stay distinct within
    ''' its style.
    ''' </summary>
    Public Shared Function GetDescription(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short, _
                                        ByVal nFormat As enuCPeriodDescription) As String
        Const PROCNAME As String = "CPeriod.GetPeriodDescription"
        Dim sLocalString As String = String.Empty

        Dim sRet As String
        Dim oCI As System.Globalization.CultureInfo
        Dim sCurrencySymbol As String

        Try

            ' Only range labels carry the currency symbol, so the culture is consulted just for
            ' that periodicity; for every other periodicity sCurrencySymbol stays Nothing and is
            ' never used.
            If nPeriodicity = CInt(enuPeriodicity.enuPeriodRange) Then
                oCI = New System.Globalization.CultureInfo(System.Globalization.CultureInfo.CurrentCulture.Name)
                sCurrencySymbol = oCI.NumberFormat.CurrencySymbol
            End If

            ' The outer choice is the style and the inner one the periodicity. A style value
            ' outside the enum falls to the final Case Else and returns "UNKNOWN".
            Select Case nFormat
                Case enuCPeriodDescription.enuRegular
                    Select Case nPeriodicity
                        Case enuPeriodicity.enuPeriodRange
                            ' The range label puts the current culture's currency symbol directly
                            ' before the number, with no space, followed by the word.
                            sRet = sCurrencySymbol & Format(nCompression) & " RANGE"
                        Case enuPeriodicity.enuPeriodVolume
                            sRet = Format(nCompression) & " SHARES"
                        Case enuPeriodicity.enuPeriodTicks
                            ' A compression of 0 or less still selects the singular text, so 0 and
                            ' 1 produce the same label and both parse back as 1.
                            sRet = TIIf(nCompression <= 1, "TICK", Format(nCompression) & " TICKS")
                        Case enuPeriodicity.enuPeriodMinutes
                            sRet = TIIf(nCompression <= 1, "1 MINUTE", Format(nCompression) & " MINUTES")
                        Case enuPeriodicity.enuPeriodDaily
                            sRet = TIIf(nCompression <= 1, "DAILY", Format(nCompression) & " DAYS")
                        Case enuPeriodicity.enuPeriodWeekly
                            sRet = TIIf(nCompression <= 1, "WEEKLY", Format(nCompression) & " WEEKS")
                        Case enuPeriodicity.enuPeriodMonthly
                            sRet = TIIf(nCompression <= 1, "MONTHLY", Format(nCompression) & " MONTHS")
                        Case enuPeriodicity.enuPeriodQuarterly
                            sRet = TIIf(nCompression <= 1, "QUARTERLY", Format(nCompression) & " QUARTERS")
                        Case enuPeriodicity.enuPeriodYearly
                            sRet = TIIf(nCompression <= 1, "YEARLY", Format(nCompression) & " YEARS")
                        Case enuPeriodicity.enuPeriodAll
                            ' "ALL" ignores compression entirely, so every compression gives the
                            ' same label; TestPC accepts any returned compression for this
                            ' periodicity.
                            sRet = "ALL"
                        Case Else
                            sRet = "UNKNOWN"
                    End Select

                ' Same wording as enuRegular, but each text, or each "%1" template together with
                ' the compression, goes through TL; the "UNKNOWN" fallback is not passed to TL.
                Case enuCPeriodDescription.enuRegularTL
                    Select Case nPeriodicity
                        Case enuPeriodicity.enuPeriodRange
                            sRet = sCurrencySymbol & TL("%1 RANGE", nCompression)
                        Case enuPeriodicity.enuPeriodVolume
                            sRet = TL("%1 SHARES", nCompression)
                        Case enuPeriodicity.enuPeriodTicks
                            sRet = TIIf(nCompression <= 1, TL("TICK"), TL("%1 TICKS", nCompression))
                        Case enuPeriodicity.enuPeriodMinutes
                            sRet = TIIf(nCompression <= 1, TL("1 MINUTE"), TL("%1 MINUTES", nCompression))
                        Case enuPeriodicity.enuPeriodDaily
                            sRet = TIIf(nCompression <= 1, TL("DAILY"), TL("%1 DAYS", nCompression))
                        Case enuPeriodicity.enuPeriodWeekly
                            sRet = TIIf(nCompression <= 1, TL("WEEKLY"), TL("%1 WEEKS", nCompression))
                        Case enuPeriodicity.enuPeriodMonthly
                            sRet = TIIf(nCompression <= 1, TL("MONTHLY"), TL("%1 MONTHS", nCompression))
                        Case enuPeriodicity.enuPeriodQuarterly
                            sRet = TIIf(nCompression <= 1, TL("QUARTERLY"), TL("%1 QUARTERS", nCompression))
                        Case enuPeriodicity.enuPeriodYearly
                            sRet = TIIf(nCompression <= 1, TL("YEARLY"), TL("%1 YEARS", nCompression))
                        Case enuPeriodicity.enuPeriodAll
                            sRet = TL("ALL")
                        Case Else
                            sRet = "UNKNOWN"
                    End Select

                ' Mixed-case wording through TL. Because GetTimeframe compares with
                ' CompareMethod.Text, upper-case and mixed-case labels parse alike.
                Case enuCPeriodDescription.enuNiceCaseTL
                    Select Case nPeriodicity
                        Case enuPeriodicity.enuPeriodRange
                            sRet = sCurrencySymbol & TL("%1 Range", nCompression)
                        Case enuPeriodicity.enuPeriodVolume
                            sRet = TL("%1 Shares", nCompression)
                        Case enuPeriodicity.enuPeriodTicks
                            sRet = TIIf(nCompression <= 1, TL("Tick"), TL("%1 Ticks", nCompression))
                        Case enuPeriodicity.enuPeriodMinutes
                            sRet = TIIf(nCompression <= 1, TL("1 Minute"), TL("%1 Minutes", nCompression))
                        Case enuPeriodicity.enuPeriodDaily
                            sRet = TIIf(nCompression <= 1, TL("Daily"), TL("%1 Days", nCompression))
                        Case enuPeriodicity.enuPeriodWeekly
                            sRet = TIIf(nCompression <= 1, TL("Weekly"), TL("%1 Weeks", nCompression))
                        Case enuPeriodicity.enuPeriodMonthly
                            sRet = TIIf(nCompression <= 1, TL("Monthly"), TL("%1 Months", nCompression))
                        Case enuPeriodicity.enuPeriodQuarterly
                            sRet = TIIf(nCompression <= 1, TL("Quarterly"), TL("%1 Quarters", nCompression))
                        Case enuPeriodicity.enuPeriodYearly
                            sRet = TIIf(nCompression <= 1, TL("Yearly"), TL("%1 Years", nCompression))
                        Case enuPeriodicity.enuPeriodAll
                            sRet = TL("All")
                        Case Else
                            sRet = "UNKNOWN"
                    End Select

                ' Abbreviated fixed wording in which daily keeps "DAY"/"DAYS". Ticks, minutes and
                ' monthly share their texts with enuXShort, so the short and extra-short styles
                ' differ only for the remaining periodicities.
                Case enuCPeriodDescription.enuShort
                    Select Case nPeriodicity
                        Case enuPeriodicity.enuPeriodRange
                            sRet = sCurrencySymbol & Format(nCompression) & " RN"
                        Case enuPeriodicity.enuPeriodVolume
                            sRet = Format(nCompression) & " SH"
                        Case enuPeriodicity.enuPeriodTicks
                            sRet = TIIf(nCompression <= 1, "T", Format(nCompression) & " T")
                        Case enuPeriodicity.enuPeriodMinutes
                            ' Minutes use "M" and monthly uses "MN". Because GetTimeframe compares
                            ' whole strings, "5 M" and "5 MN" stay distinct.
                            sRet = TIIf(nCompression <= 1, "1 M", Format(nCompression) & " M")
                        Case enuPeriodicity.enuPeriodDaily
                            sRet = TIIf(nCompression <= 1, "DAY", Format(nCompression) & " DAYS")
                        Case enuPeriodicity.enuPeriodWeekly
                            sRet = TIIf(nCompression <= 1, "WK", Format(nCompression) & " WK")
                        Case enuPeriodicity.enuPeriodMonthly
                            sRet = TIIf(nCompression <= 1, "MN", Format(nCompression) & " MN")
                        Case enuPeriodicity.enuPeriodQuarterly
                            sRet = TIIf(nCompression <= 1, "QT", Format(nCompression) & " QT")
                        Case enuPeriodicity.enuPeriodYearly
                            sRet = TIIf(nCompression <= 1, "YR", Format(nCompression) & " YR")
                        Case enuPeriodicity.enuPeriodAll
                            sRet = "ALL"
                        Case Else
                            sRet = "UNKNOWN"
                    End Select

                Case enuCPeriodDescription.enuShortTL
                    Select Case nPeriodicity
                        Case enuPeriodicity.enuPeriodRange
                            sRet = sCurrencySymbol & TL("%1 RN", nCompression)
                        Case enuPeriodicity.enuPeriodVolume
                            sRet = TL("%1 SH", nCompression)
                        Case enuPeriodicity.enuPeriodTicks
                            sRet = TIIf(nCompression <= 1, TL("T"), TL("%1 T", nCompression))
                        Case enuPeriodicity.enuPeriodMinutes
                            sRet = TIIf(nCompression <= 1, TL("1 M"), TL("%1 M", nCompression))
                        Case enuPeriodicity.enuPeriodDaily
                            sRet = TIIf(nCompression <= 1, TL("DAY"), TL("%1 DAYS", nCompression))
                        Case enuPeriodicity.enuPeriodWeekly
                            sRet = TIIf(nCompression <= 1, TL("WK"), TL("%1 WK", nCompression))
                        Case enuPeriodicity.enuPeriodMonthly
                            sRet = TIIf(nCompression <= 1, TL("MN"), TL("%1 MN", nCompression))
                        Case enuPeriodicity.enuPeriodQuarterly
                            sRet = TIIf(nCompression <= 1, TL("QT"), TL("%1 QT", nCompression))
                        Case enuPeriodicity.enuPeriodYearly
                            sRet = TIIf(nCompression <= 1, TL("YR"), TL("%1 YR", nCompression))
                        Case enuPeriodicity.enuPeriodAll
                            sRet = TL("ALL")
                        Case Else
                            sRet = "UNKNOWN"
                    End Select

                ' The shortest fixed wording; monthly keeps two letters so it differs from the
                ' minutes "M".
                Case enuCPeriodDescription.enuXShort
                    Select Case nPeriodicity
                        Case enuPeriodicity.enuPeriodRange
                            sRet = sCurrencySymbol & Format(nCompression) & " R"
                        Case enuPeriodicity.enuPeriodVolume
                            sRet = Format(nCompression) & " S"
                        Case enuPeriodicity.enuPeriodTicks
                            sRet = TIIf(nCompression <= 1, "T", Format(nCompression) & " T")
                        Case enuPeriodicity.enuPeriodMinutes
                            sRet = TIIf(nCompression <= 1, "1 M", Format(nCompression) & " M")
                        Case enuPeriodicity.enuPeriodDaily
                            sRet = TIIf(nCompression <= 1, "D", Format(nCompression) & " D")
                        Case enuPeriodicity.enuPeriodWeekly
                            sRet = TIIf(nCompression <= 1, "W", Format(nCompression) & " W")
                        Case enuPeriodicity.enuPeriodMonthly
                            sRet = TIIf(nCompression <= 1, "MN", Format(nCompression) & " MN")
                        Case enuPeriodicity.enuPeriodQuarterly
                            sRet = TIIf(nCompression <= 1, "Q", Format(nCompression) & " Q")
                        Case enuPeriodicity.enuPeriodYearly
                            sRet = TIIf(nCompression <= 1, "Y", Format(nCompression) & " Y")
                        Case enuPeriodicity.enuPeriodAll
                            sRet = "A"
                        Case Else
                            sRet = "UNKNOWN"
                    End Select

                ' Extra-short wording through TL, using the same templates as enuXShort.
                Case enuCPeriodDescription.enuXShortTL
                    Select Case nPeriodicity
                        Case enuPeriodicity.enuPeriodRange
                            sRet = sCurrencySymbol & TL("%1 R", nCompression)
                        Case enuPeriodicity.enuPeriodVolume
                            sRet = TL("%1 S", nCompression)
                        Case enuPeriodicity.enuPeriodTicks
                            sRet = TIIf(nCompression <= 1, TL("T"), TL("%1 T", nCompression))
                        Case enuPeriodicity.enuPeriodMinutes
                            sRet = TIIf(nCompression <= 1, TL("1 M"), TL("%1 M", nCompression))
                        Case enuPeriodicity.enuPeriodDaily
                            sRet = TIIf(nCompression <= 1, TL("D"), TL("%1 D", nCompression))
                        Case enuPeriodicity.enuPeriodWeekly
                            sRet = TIIf(nCompression <= 1, TL("W"), TL("%1 W", nCompression))
                        Case enuPeriodicity.enuPeriodMonthly
                            sRet = TIIf(nCompression <= 1, TL("MN"), TL("%1 MN", nCompression))
                        Case enuPeriodicity.enuPeriodQuarterly
                            sRet = TIIf(nCompression <= 1, TL("Q"), TL("%1 Q", nCompression))
                        Case enuPeriodicity.enuPeriodYearly
                            sRet = TIIf(nCompression <= 1, TL("Y"), TL("%1 Y", nCompression))
                        Case enuPeriodicity.enuPeriodAll
                            sRet = TL("A")
                        Case Else
                            sRet = "UNKNOWN"
                    End Select

                Case Else
                    sRet = "UNKNOWN"
            End Select

            Return sRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    ''' <summary>
    ''' Parses a label back into periodicity and compression for one style. It reads a leading
    ''' number, then compares the text with what GetDescription produces for each periodicity using
    ''' that number, and returns the results through the ByRef arguments. When nothing matches,
    ''' periodicity stays enuPeriodInvalid and compression keeps the parsed number. For example, "3
    ''' weeks" in enuRegular reads 3 and matches "3 WEEKS", giving weekly 3, while "weekly" has no
    ''' number, keeps 1 and matches "WEEKLY".
    ''' </summary>
    Public Shared Sub GetTimeframe(ByVal sDescription As String, ByVal nFormat As enuCPeriodDescription, ByRef nPeriodicity As VTBase70.enuPeriodicity, ByRef nCompression As Short)
        Const PROCNAME As String = "CPeriod.GetTimeframe"
        Dim sLocalString As String = String.Empty

        Try

            ' The outputs are reset first, so the caller's incoming values never leak through, and
            ' a label without a leading number gets compression 1.
            nPeriodicity = enuPeriodicity.enuPeriodInvalid
            nCompression = 1

            ' One Replace pass turns each pair of spaces into one, so "5  DAYS" matches "5 DAYS";
            ' a run of three spaces still leaves two.
            sDescription = sDescription.Replace("  ", " ")

            ' Prefixes of 1 to 5 characters are checked in turn, and each numeric one overwrites
            ' the last, so the longest numeric prefix wins. For "15 MINUTES" this reads "1" and
            ' then "15", and ends with 15. The string converts implicitly to Short, so a numeric
            ' prefix beyond the Short range raises an overflow exception.
            If IsNumeric(Left(sDescription, 1)) Then nCompression = Left(sDescription, 1)
            If IsNumeric(Left(sDescription, 2)) Then nCompression = Left(sDescription, 2)
            If IsNumeric(Left(sDescription, 3)) Then nCompression = Left(sDescription, 3)
            If IsNumeric(Left(sDescription, 4)) Then nCompression = Left(sDescription, 4)
            If IsNumeric(Left(sDescription, 5)) Then nCompression = Left(sDescription, 5)
            ' Zero or negative numbers become 1, matching how GetDescription renders them with the
            ' singular text.
            If nCompression <= 0 Then nCompression = 1

            ' Select Case True evaluates each comparison in order and stops at the first label
            ' equal to the input, starting with minutes.
            Select Case True
                Case StrComp(GetDescription(enuPeriodicity.enuPeriodMinutes, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodMinutes
                    Return

                Case StrComp(GetDescription(enuPeriodicity.enuPeriodDaily, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodDaily
                    Return

                Case StrComp(GetDescription(enuPeriodicity.enuPeriodWeekly, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodWeekly
                    Return

                Case StrComp(GetDescription(enuPeriodicity.enuPeriodMonthly, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodMonthly
                    Return

                Case StrComp(GetDescription(enuPeriodicity.enuPeriodQuarterly, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodQuarterly
                    Return

                Case StrComp(GetDescription(enuPeriodicity.enuPeriodYearly, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodYearly
                    Return

                Case StrComp(GetDescription(enuPeriodicity.enuPeriodTicks, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodTicks
                    Return

                Case StrComp(GetDescription(enuPeriodicity.enuPeriodVolume, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodVolume
                    Return

                Case StrComp(GetDescription(enuPeriodicity.enuPeriodRange, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodRange
                    Return

                Case StrComp(GetDescription(enuPeriodicity.enuPeriodAll, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodAll
                    Return

                ' Matching "UNKNOWN" sets enuPeriodInvalid explicitly; that equals the reset
                ' value, so an unknown label and an unmatched text end the same way.
                Case StrComp(GetDescription(enuPeriodicity.enuPeriodInvalid, nCompression, nFormat), sDescription, CompareMethod.Text) = 0
                    nPeriodicity = enuPeriodicity.enuPeriodInvalid
                    Return

            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Sub

    ''' <summary>
    ''' True only for minutes, ticks, volume and range.
    ''' </summary>
    Public Shared Function IsIntradayPeriodicity(ByVal nPeriodicity As VTBase70.enuPeriodicity) As Boolean
        Const PROCNAME As String = "CPeriod.IsIntradayPeriodicity"
        Dim sLocalString As String = String.Empty

        Dim lRet As Integer

        Try

            ' Or evaluates all four tests. The Boolean is stored in an Integer, where True becomes
            ' -1, and converted back on return, where any non-zero value is True.
            lRet = CBool(nPeriodicity = VTBase70.enuPeriodicity.enuPeriodMinutes Or nPeriodicity = VTBase70.enuPeriodicity.enuPeriodTicks Or nPeriodicity = VTBase70.enuPeriodicity.enuPeriodVolume Or nPeriodicity = VTBase70.enuPeriodicity.enuPeriodRange)
            Return lRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    ''' <summary>
    ''' True only for minutes through yearly; ticks, volume, range, all and invalid return False.
    ''' </summary>
    Public Shared Function IsTimeBased(ByVal nPeriodicity As VTBase70.enuPeriodicity) As Boolean
        Const PROCNAME As String = "IsTimeBased"
        Dim sLocalString As String = String.Empty

        Dim lRet As Integer

        Try
            lRet = (nPeriodicity = VTBase70.enuPeriodicity.enuPeriodMinutes Or nPeriodicity = VTBase70.enuPeriodicity.enuPeriodDaily Or nPeriodicity = VTBase70.enuPeriodicity.enuPeriodWeekly Or nPeriodicity = VTBase70.enuPeriodicity.enuPeriodMonthly Or nPeriodicity = enuPeriodicity.enuPeriodQuarterly Or nPeriodicity = VTBase70.enuPeriodicity.enuPeriodYearly)
            Return lRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    ''' <summary>
    ''' True only for ticks, volume and range, so enuPeriodAll and enuPeriodInvalid are neither
    ''' time-based nor non-time-based, and a test of Not IsNonTimeBased includes both of them.
    ''' </summary>
    Public Shared Function IsNonTimeBased(ByVal nPeriodicity As VTBase70.enuPeriodicity) As Boolean
        Const PROCNAME As String = "IsNonTimeBased"
        Dim sLocalString As String = String.Empty

        Dim lRet As Integer

        Try

            lRet = CBool(nPeriodicity = VTBase70.enuPeriodicity.enuPeriodTicks Or nPeriodicity = VTBase70.enuPeriodicity.enuPeriodVolume Or nPeriodicity = VTBase70.enuPeriodicity.enuPeriodRange)
            Return lRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    ''' <summary>
    ''' Sets both identifying fields at once without validation; the analysis flags, LastBars and
    ''' MinRecs are left as they were.
    ''' </summary>
    Public Sub Initialize(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short)
        Const PROCNAME As String = "Initialize"
        Dim sLocalString As String = String.Empty

        Try
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Sub

    Public Property AnalyzeStrategies() As Boolean
        Get
            Const PROCNAME As String = "AnalyzeStrategies"
            Dim sLocalString As String = String.Empty

            Dim lRet As Boolean
            Try

                lRet = mbAnalyzeStrategies
                Return lRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbAnalyzeStrategies = Value
        End Set
    End Property

    Public Property AnalyzePatterns() As Boolean
        Get
            Const PROCNAME As String = "AnalyzePatterns"
            Dim sLocalString As String = String.Empty

            Dim lRet As Boolean
            Try

                lRet = mbAnalyzePatterns
                Return lRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbAnalyzePatterns = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads True when either flag is set. Setting it writes the same value to both flags, so
    ''' assigning False clears AnalyzePatterns even if only that flag had been set.
    ''' </summary>
    Public Property Analyze() As Boolean
        Get
            Const PROCNAME As String = "Analyze"
            Dim sLocalString As String = String.Empty

            Dim lRet As Boolean
            Try

                lRet = mbAnalyzeStrategies Or mbAnalyzePatterns
                Return lRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            mbAnalyzeStrategies = Value
            mbAnalyzePatterns = Value
        End Set
    End Property

    Public Property LastBars() As Integer
        Get
            Const PROCNAME As String = "LastBars"
            Dim sLocalString As String = String.Empty

            Dim lRet As Integer
            Try

                lRet = mnLastBars
                Return lRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As Integer)
            mnLastBars = Value
        End Set
    End Property

    Public Property MinRecs() As Integer
        Get
            Const PROCNAME As String = "MinRecs"
            Dim sLocalString As String = String.Empty

            Dim lRet As Integer
            Try

                lRet = mnMinRecs
                Return lRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As Integer)
            mnMinRecs = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting Periodicity or Compression directly skips all clamping; only the fuzzy parsers limit
    ''' compression.
    ''' </summary>
    Public Property Periodicity() As VTBase70.enuPeriodicity
        Get
            Const PROCNAME As String = "Periodicity"
            Dim sLocalString As String = String.Empty

            Dim lRet As VTBase70.enuPeriodicity
            Try

                lRet = mnPeriodicity
                Return lRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As VTBase70.enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property

    Public Property Compression() As Short
        Get
            Const PROCNAME As String = "Compression"
            Dim sLocalString As String = String.Empty

            Dim lRet As Short
            Try

                lRet = mnCompression
                Return lRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As Short)
            mnCompression = Value
        End Set
    End Property

    ''' <summary>
    ''' The regular label of this instance. The setter parses with the same style, so assigning what
    ''' the getter returned restores the same periodicity and any compression of 1 or more.
    ''' </summary>
    Public Property Description() As String
        Get
            Const PROCNAME As String = "Description"
            Dim sLocalString As String = String.Empty

            Dim sRet As String
            Try

                sRet = GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuRegular)
                Return sRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As String)
            ' The fields are passed ByRef, so GetTimeframe writes them directly. An unmatched text
            ' sets periodicity to enuPeriodInvalid and compression to the parsed leading number,
            ' and the reset values are already in place before any matching starts.
            GetTimeframe(Value, enuCPeriodDescription.enuRegular, mnPeriodicity, mnCompression)
        End Set
    End Property

    Public Property DescriptionTL() As String
        Get
            Const PROCNAME As String = "DescriptionTL"
            Dim sLocalString As String = String.Empty

            Dim sRet As String
            Try

                sRet = GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuRegularTL)
                Return sRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As String)
            GetTimeframe(Value, enuCPeriodDescription.enuRegularTL, mnPeriodicity, mnCompression)
        End Set
    End Property

    Public Property ShortDescription() As String
        Get
            Const PROCNAME As String = "ShortDescription"
            Dim sLocalString As String = String.Empty

            Dim sRet As String
            Try

                sRet = GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuShort)
                Return sRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As String)
            GetTimeframe(Value, enuCPeriodDescription.enuShort, mnPeriodicity, mnCompression)
        End Set
    End Property

    Public Property ShortDescriptionTL() As String
        Get
            Const PROCNAME As String = "ShortDescriptionTL"
            Dim sLocalString As String = String.Empty

            Dim sRet As String
            Try

                sRet = GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuShortTL)
                Return sRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As String)
            GetTimeframe(Value, enuCPeriodDescription.enuShortTL, mnPeriodicity, mnCompression)
        End Set
    End Property

    Public Property XShortDescription() As String
        Get
            Const PROCNAME As String = "XShortDescription"
            Dim sLocalString As String = String.Empty

            Dim sRet As String
            Try

                sRet = GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuXShort)
                Return sRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As String)
            GetTimeframe(Value, enuCPeriodDescription.enuXShort, mnPeriodicity, mnCompression)
        End Set
    End Property

    Public Property XShortDescriptionTL() As String
        Get
            Const PROCNAME As String = "XShortDescriptionTL"
            Dim sLocalString As String = String.Empty

            Dim sRet As String
            Try

                sRet = GetDescription(mnPeriodicity, mnCompression, enuCPeriodDescription.enuXShortTL)
                Return sRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
            End Try

        End Get
        Set(ByVal Value As String)
            GetTimeframe(Value, enuCPeriodDescription.enuXShortTL, mnPeriodicity, mnCompression)
        End Set
    End Property

    ''' <summary>
    ''' Display text in the localized short style, i.e. the TL form of labels such as "5 M".
    ''' </summary>
    Public Overrides Function ToString() As String

        Const PROCNAME As String = "GetXPC1"
        Dim sLocalString As String = String.Empty

        Dim sRet As String

        Try

            sRet = ShortDescriptionTL
            Return sRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try

    End Function

    ''' <summary>
    ''' Runs the parser below and then clamps its output. Compression below 1 becomes 1, anything
    ''' other than ticks, volume or range is capped at 1000, and any periodicity other than minutes
    ''' is forced to compression 1. The parser already applies the first and last rules, so only the
    ''' cap adds anything: "2000m" parses as minutes 2000 and ends as minutes 1000.
    ''' </summary>
    Public Sub SetPCFromFuzzyDescription(ByVal sDescription As String)
        '^^
        '
        'Sets Periodicity and Compression, given a term like "5 days", "1.5 weeks",
        '"15min", "minutely", "60 sec" etc.
        '
        '*** UNTESTED ***
        '
        '^^
        Const PROCNAME As String = "SetPCFromFuzzyDescription"
        Dim sLocalString As String = String.Empty

        Dim lPeriodicity As VTBase70.enuPeriodicity
        Dim lCompression As Short

        Try

            ' The results land in the fields first; the steps below read them back, adjust them
            ' and write them again.
            SetPCFromFuzzyDescriptionUnSafe(sDescription)

            lPeriodicity = mnPeriodicity
            lCompression = mnCompression

            If lCompression <= 0 Then lCompression = 1
            If Not IsNonTimeBased(lPeriodicity) Then
                '* don't allow compression > 1000
                If lCompression > 1000 Then lCompression = 1000
            End If
            If lPeriodicity <> VTBase70.enuPeriodicity.enuPeriodMinutes Then
                lCompression = 1
            End If

            mnPeriodicity = lPeriodicity
            mnCompression = lCompression

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Sub

    ''' <summary>
    ''' Guesses the periodicity from where certain letters first appear near the start of the text,
    ''' then the compression from a leading number of up to five characters. Letters are tried in a
    ''' fixed order, the first hit wins, and later letters are ignored. Compression is kept only for
    ''' minutes; every other result, including a failed guess, gets 1. For example, "15min" has no
    ''' D, W, MN, MO, Q or Y but has M at position 3 and reads 15, giving minutes 15, while "5 days"
    ''' finds D at 3 and gives daily 1.
    ''' </summary>
    Public Sub SetPCFromFuzzyDescriptionUnSafe(ByVal sDescription As String)
        '^^
        '
        'See SetPCFromFuzzyDescription.
        '
        'Note:          This checks for "mo" and "mon" and returns enuMonth.
        'Note:          This method can crash if a bad parameter is passed (e.g. non-string), so SetPCFromFuzzyDescription
        '               provides a wrapper
        '
        '*** UNTESTED ***
        '
        '
        '^^
        Const PROCNAME As String = "SetPCFromFuzzyDescriptionUnSafe"
        Dim sLocalString As String = String.Empty

        Dim lPeriodicity As VTBase70.enuPeriodicity
        Dim lCompression As Short

        Try
            Dim lPos As Integer
            ' enuPeriodInvalid remains if no letter test passes, for instance when the only
            ' matching letter lies beyond its position limit.
            lPeriodicity = enuPeriodicity.enuPeriodInvalid

            ' InStr with CompareMethod.Text ignores case and returns a 1-based position, or 0 when
            ' the letter is absent. The 1-to-4 window lets up to three characters of number and
            ' space come first, as in "15 d".
            lPos = InStr(sDescription, "D", CompareMethod.Text)
            If lPos >= 1 And lPos <= 4 Then
                lPeriodicity = enuPeriodicity.enuPeriodDaily
            End If

            lPos = InStr(sDescription, "W", CompareMethod.Text)
            If lPeriodicity = enuPeriodicity.enuPeriodInvalid And lPos >= 1 And lPos <= 4 Then
                lPeriodicity = enuPeriodicity.enuPeriodWeekly
            End If

            ' MN and MO are tested before the single M, so "5mn" and "month" become monthly rather
            ' than minutes.
            lPos = InStr(sDescription, "MN", CompareMethod.Text)
            If lPeriodicity = enuPeriodicity.enuPeriodInvalid And lPos >= 1 And lPos <= 4 Then
                lPeriodicity = enuPeriodicity.enuPeriodMonthly
            End If

            lPos = InStr(sDescription, "MO", CompareMethod.Text)
            If lPeriodicity = enuPeriodicity.enuPeriodInvalid And lPos >= 1 And lPos <= 4 Then
                lPeriodicity = enuPeriodicity.enuPeriodMonthly
            End If

            lPos = InStr(sDescription, "Q", CompareMethod.Text)
            If lPeriodicity = enuPeriodicity.enuPeriodInvalid And lPos >= 1 And lPos <= 4 Then
                lPeriodicity = enuPeriodicity.enuPeriodQuarterly
            End If

            lPos = InStr(sDescription, "Y", CompareMethod.Text)
            If lPeriodicity = enuPeriodicity.enuPeriodInvalid And lPos >= 1 And lPos <= 4 Then
                lPeriodicity = enuPeriodicity.enuPeriodYearly
            End If

            ' The single-letter tests for minutes, ticks, volume and range accept one more
            ' position (1 to 5), so "1000m" still reaches minutes.
            lPos = InStr(sDescription, "M", CompareMethod.Text)
            If lPeriodicity = enuPeriodicity.enuPeriodInvalid And lPos >= 1 And lPos <= 5 Then
                lPeriodicity = enuPeriodicity.enuPeriodMinutes
            End If

            lPos = InStr(sDescription, "T", CompareMethod.Text)
            If lPeriodicity = enuPeriodicity.enuPeriodInvalid And lPos >= 1 And lPos <= 5 Then
                lPeriodicity = enuPeriodicity.enuPeriodTicks
            End If

            lPos = InStr(sDescription, "S", CompareMethod.Text)
            If lPeriodicity = enuPeriodicity.enuPeriodInvalid And lPos >= 1 And lPos <= 5 Then
                lPeriodicity = enuPeriodicity.enuPeriodVolume
            End If

            lPos = InStr(sDescription, "R", CompareMethod.Text)
            If lPeriodicity = enuPeriodicity.enuPeriodInvalid And lPos >= 1 And lPos <= 5 Then
                lPeriodicity = enuPeriodicity.enuPeriodRange
            End If

            ' Same longest-prefix rule as GetTimeframe. lCompression starts at 0, so text without
            ' a leading number falls to 1 below.
            If IsNumeric(Left(sDescription, 1)) Then lCompression = Left(sDescription, 1)
            If IsNumeric(Left(sDescription, 2)) Then lCompression = Left(sDescription, 2)
            If IsNumeric(Left(sDescription, 3)) Then lCompression = Left(sDescription, 3)
            If IsNumeric(Left(sDescription, 4)) Then lCompression = Left(sDescription, 4)
            If IsNumeric(Left(sDescription, 5)) Then lCompression = Left(sDescription, 5)

            If lCompression <= 0 Then lCompression = 1
            ' Compression survives only for minutes, so "3 weeks" becomes weekly 1.
            If lPeriodicity <> VTBase70.enuPeriodicity.enuPeriodMinutes Then lCompression = 1

            mnPeriodicity = lPeriodicity
            mnCompression = lCompression

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a "PPP_CCC" key from the periodicity's enum value and the compression, each
    ''' zero-padded to three digits; compression 5 gives "005" as the second part. Instances with
    ''' equal periodicity and compression produce equal keys.
    ''' </summary>
    Public Function Key() As String
        Const PROCNAME As String = "Key"
        Dim sLocalString As String = String.Empty

        Dim sRet As String

        Try

            sRet = Format(CInt(mnPeriodicity), "000") & "_" & Format(CInt(mnCompression), "000")
            Return sRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    ''' <summary>
    ''' Instance wrapper around the shared FieldPrefix with explicit arguments; it ignores this
    ''' instance's own fields.
    ''' </summary>
    Public Function FieldPrefixVB60(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As String
        '^^
        '** FOR COMPATIBILITY WITH VB6 VERSION: DO NOT USE*************
        '
        '^^
        Const PROCNAME As String = "FieldPrefixVB60"
        Dim sLocalString As String = String.Empty

        Dim sRet As String

        Try

            sRet = FieldPrefix(nPeriodicity, nCompression)
            Return sRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    ''' <summary>
    ''' Prefix for this instance's own periodicity and compression, produced by the shared overload.
    ''' </summary>
    Public Function FieldPrefix() As String
        '^^
        '** FOR COMPATIBILITY WITH VB6 VERSION: DO NOT USE*************
        '
        '^^
        Const PROCNAME As String = "FieldPrefix"
        Dim sLocalString As String = String.Empty

        Dim sRet As String

        Try

            sRet = FieldPrefix(mnPeriodicity, mnCompression)
            Return sRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds "letter[number]_", where the letter names the periodicity ("o" for monthly) and the
    ''' number is added when compression exceeds 1 or the periodicity is intraday. Monthly 3 gives
    ''' "o3_", weekly 13 gives "w13_" and minutes 1 gives "m1_". Periodicities without a letter
    ''' contribute nothing, so enuPeriodAll with compression 2 gives "2_". DeductPrefix reads this
    ''' layout back.
    ''' </summary>
    Public Shared Function FieldPrefix(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As String
        '****FOR BACKWARDS COMPATIBILITY ONLY - DON'T USE, DON'T CD_TRANS****
        'does NOT include pc_trans behavior
        'does NOT distinguish periodicity in 1 min bars from tick
        'does ignore x seconds and x ms periodicities (treats same as 1 min)
        'returns field prefix for the given compression and periodicity, e.g. "d_", "13w_", "25mn_"
        '    1 minute, 2 minute, 5 minute already could correspond to same 1 min too
        '****************************************************************

        Const PROCNAME As String = "FieldPrefix"
        Dim sLocalString As String = String.Empty

        Dim sRet As String

        Try

            sRet = ""

            Select Case nPeriodicity
                Case enuPeriodicity.enuPeriodYearly
                    sRet = "y"
                Case enuPeriodicity.enuPeriodQuarterly
                    sRet = "q"
                Case enuPeriodicity.enuPeriodMonthly
                    sRet = "o"
                Case enuPeriodicity.enuPeriodWeekly
                    sRet = "w"
                Case enuPeriodicity.enuPeriodDaily
                    sRet = "d"
                Case enuPeriodicity.enuPeriodMinutes
                    sRet = "m"
                Case enuPeriodicity.enuPeriodTicks
                    sRet = "t"
                Case enuPeriodicity.enuPeriodVolume
                    sRet = "s"
                Case enuPeriodicity.enuPeriodRange
                    sRet = "r"
            End Select

            ' Intraday periodicities always carry the number, even at compression 1, while daily
            ' and longer omit it at 1. OrElse skips IsIntradayPeriodicity once compression exceeds
            ' 1.
            If nCompression > 1 OrElse IsIntradayPeriodicity(nPeriodicity) Then sRet = sRet & Format(nCompression)
            sRet = sRet & "_"

            Return sRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    ''' <summary>
    ''' Instance wrapper around the shared DeductPrefix; the outputs pass straight through the ByRef
    ''' arguments.
    ''' </summary>
    Public Function DeductPrefixVB60(ByVal sFieldName As String, ByRef nPeriodicity As VTBase70.enuPeriodicity, _
                            ByRef nCompression As Short, ByRef sCleanFieldName As String) As Boolean
        '^^
        'Deduce periodicity and compression given a field prefix, e.g. "o3_", "13w_", "25mn_", "f_low"
        'Also set clean field name, "low" (same as original name if no field prefix)
        '^^
        Const PROCNAME As String = "DeductPrefixVB60"
        Dim sLocalString As String = String.Empty

        Dim fRet As Boolean

        Try

            fRet = DeductPrefix(sFieldName, nPeriodicity, nCompression, sCleanFieldName)
            Return fRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the first letter is one FieldPrefix emits and an underscore follows
    ''' that letter plus up to three digits. "w13_close" tries "13_" (not numeric), then "13", and
    ''' gives weekly 13, clean name "close" and True. "d_low" finds no digits, keeps 1 and checks
    ''' for "_" at position 2. "m1_close" gives minutes 1.
    ''' </summary>
    Public Shared Function DeductPrefix(ByVal sFieldName As String, ByRef nPeriodicity As VTBase70.enuPeriodicity, _
            ByRef nCompression As Short, ByRef sCleanFieldName As String) As Boolean
        '^^
        'Deduce periodicity and compression given a field prefix, e.g. "o3_", "q_", "13w_", "25mn_", "f_low"
        'Also set clean field name, "low" (same as original name if no field prefix)
        '
        'Returns true if periodicity/compression were defined in field;
        'But in any event, sets periodicity and compression to 0 if not defined;
        'If periodicity is not defined then sets cleanfieldname to original field name;
        '
        '**See method FieldPrefix for use of _ in field comp
        '
        '*** DEFECT (REDUNDANT): ALLOWS PARSING OF "XX_X" AS XX COMPRESSION, eg. 1W_CLOSE -> 11W_CLOSE
        '
        '*** DEFECT (SERIOUS): ALLOWS PARSING OF "DDDDDDDDDD_X" AS 999 COMPRESSION, 999999999_CLOSE -> D
        '
        '^^
        Const PROCNAME As String = "DeductPrefix"
        Dim sLocalString As String = String.Empty

        Dim fRet As Boolean

        Try

            ' Names shorter than three characters return False at once. Only sCleanFieldName is
            ' set; nPeriodicity and nCompression keep whatever the caller passed.
            If Len(sFieldName) < 3 Then
                sCleanFieldName = sFieldName
                fRet = False
                Return fRet
            End If

            'CLEAR PERIODS
            Dim fIsErr As Boolean

            fIsErr = False

            Dim sChar1 As String
            ' The first character is lowercased. fIsErr turns True only for the nine letters
            ' FieldPrefix uses, and later steps can only turn it back to False.
            sChar1 = LCase(Left(sFieldName, 1))
            nCompression = 1
            Select Case sChar1
                Case "y"
                    nPeriodicity = enuPeriodicity.enuPeriodYearly
                    fIsErr = True
                Case "q"
                    nPeriodicity = enuPeriodicity.enuPeriodQuarterly
                    fIsErr = True
                Case "o"
                    nPeriodicity = enuPeriodicity.enuPeriodMonthly
                    fIsErr = True
                Case "w"
                    nPeriodicity = enuPeriodicity.enuPeriodWeekly
                    fIsErr = True
                Case "d"
                    nPeriodicity = enuPeriodicity.enuPeriodDaily
                    fIsErr = True
                Case "m"
                    nPeriodicity = enuPeriodicity.enuPeriodMinutes
                    fIsErr = True
                Case "t"
                    nPeriodicity = enuPeriodicity.enuPeriodTicks
                    fIsErr = True
                Case "s"
                    nPeriodicity = enuPeriodicity.enuPeriodVolume
                    fIsErr = True
                Case "r"
                    nPeriodicity = enuPeriodicity.enuPeriodRange
                    fIsErr = True
            End Select
            ' Tries three, two and then one digit after the letter, and requires the underscore
            ' directly after them. The clean name is cut from just past that position even when
            ' the underscore check fails, because the reset below then replaces it.
            If IsNumeric(Mid(sFieldName, 2, 3)) Then
                nCompression = Mid(sFieldName, 2, 3)
                sCleanFieldName = Mid(sFieldName, 6)
                fIsErr = fIsErr AndAlso CBool(Mid(sFieldName, 5, 1) = "_")
            ElseIf IsNumeric(Mid(sFieldName, 2, 2)) Then
                nCompression = Mid(sFieldName, 2, 2)
                sCleanFieldName = Right(sFieldName, Len(sFieldName) - 4)
                fIsErr = fIsErr AndAlso CBool(Mid(sFieldName, 4, 1) = "_")
            ElseIf IsNumeric(Mid(sFieldName, 2, 1)) Then
                nCompression = Mid(sFieldName, 2, 1)
                sCleanFieldName = Right(sFieldName, Len(sFieldName) - 3)
                fIsErr = fIsErr AndAlso CBool(Mid(sFieldName, 3, 1) = "_")
            Else
                nCompression = 1
                sCleanFieldName = Right(sFieldName, Len(sFieldName) - 2)
                fIsErr = fIsErr AndAlso CBool(Mid(sFieldName, 2, 1) = "_")
            End If

            ' On failure, periodicity and compression become numeric 0 and the clean name becomes
            ' the full input, so callers can test either the Boolean or the zero values.
            If Not (fIsErr) Then
                nPeriodicity = 0
                nCompression = 0
                sCleanFieldName = sFieldName
            End If

            fRet = fIsErr
            Return fRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function
    ''' <summary>
    ''' Obsolete makes .NET callers get a compiler warning. This instance method only forwards to
    ''' the shared IsNonTimeBased, giving COM clients an instance entry point.
    ''' </summary>
    <Obsolete("Use static period of CPeriod directly. This method is only used from VB60!")> _
    Public Function IsNonTimeBasedVB60(ByVal nPeriodicity As VTBase70.enuPeriodicity) As Boolean
        '*DO NOT USE: COMPATIBILITY WITH VB6 VERSION ONLY*
        Const PROCNAME As String = "IsNonTimeBasedVB60"
        Dim sLocalString As String = String.Empty

        Dim fRet As Boolean

        Try

            fRet = IsNonTimeBased(nPeriodicity)
            Return fRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function
    ''' <summary>
    ''' Instance entry point that only forwards to the shared IsIntradayPeriodicity, with the same
    ''' Obsolete warning for .NET callers.
    ''' </summary>
    <Obsolete("Use static period of CPeriod directly. This method is only used from VB60!")> _
    Public Function IsIntradayPeriodicityVB60(ByVal nPeriodicity As VTBase70.enuPeriodicity) As Boolean
        '*DO NOT USE: COMPATIBILITY WITH VB6 VERSION ONLY*
        Const PROCNAME As String = "IsIntradayPeriodicityVB60"
        Dim sLocalString As String = String.Empty

        Dim fRet As Boolean

        Try

            fRet = IsIntradayPeriodicity(nPeriodicity)
            Return fRet

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Function

    ''' <summary>
    ''' Round-trip self test over eleven periodicities, including enuPeriodInvalid and enuPeriodAll.
    ''' The counters are added to, not reset, so the caller supplies their starting values.
    ''' </summary>
    Public Sub Test(ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
        Const PROCNAME As String = "Test"
        Dim sLocalString As String = String.Empty

        Try

            TestPC(enuPeriodicity.enuPeriodInvalid, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.enuPeriodTicks, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.enuPeriodVolume, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.enuPeriodRange, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.enuPeriodMinutes, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.enuPeriodDaily, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.enuPeriodWeekly, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.enuPeriodMonthly, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.enuPeriodQuarterly, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.enuPeriodYearly, nNumTests, nNumFailed)
            TestPC(enuPeriodicity.enuPeriodAll, nNumTests, nNumFailed)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sLocalString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLocalString, False)
        End Try
    End Sub

    ''' <summary>
    ''' For each of the seven styles and each compression from 1 to 15 (105 cases), renders a label
    ''' and parses it back with the same style. A case fails unless the periodicity comes back
    ''' unchanged and, except for invalid and all, the compression too. nNumTests rises once per
    ''' call, while nNumFailed rises once per failing case.
    ''' </summary>
    Private Shared Sub TestPC(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
        '^^
        'Test public interface methods
        '^^
        Dim nRetCompression As Short
        Dim nCompression As Short
        Dim nFormat As enuCPeriodDescription
        Dim sRet As String

        nNumTests = nNumTests + 1

        For nFormat = enuCPeriodDescription.enuRegular To enuCPeriodDescription.enuXShortTL
            For nCompression = 1 To 15
                Dim nTempPeriodicity As VTBase70.enuPeriodicity
                sRet = GetDescription(nPeriodicity, nCompression, nFormat)
                nTempPeriodicity = enuPeriodicity.enuPeriodInvalid
                nRetCompression = -5
                ' Lowercasing before parsing checks that GetTimeframe ignores case, since
                ' GetDescription emits upper-case or mixed-case text.
                GetTimeframe(LCase(sRet), nFormat, nTempPeriodicity, nRetCompression)
                If Not (nPeriodicity = nTempPeriodicity And (nCompression = nRetCompression Or nPeriodicity = enuPeriodicity.enuPeriodInvalid Or nPeriodicity = enuPeriodicity.enuPeriodAll)) Then
                    nNumFailed = nNumFailed + 1
                End If
            Next nCompression
        Next nFormat
    End Sub

    ''' <summary>
    ''' Maps a compression to an allowed value per periodicity. Minutes and daily pass through,
    ''' weekly above 15 falls back to 1 rather than 15, and everything else becomes 1. VB Select
    ''' Case does not fall through, so the empty minutes and daily cases leave the value unchanged,
    ''' and a weekly value of 0 or less also passes through.
    ''' </summary>
    Private Shared Function LimitCompression(ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short) As Short
        '^^
        'Compression must be 1-15 for weeks
        '^^
        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodMinutes
            Case enuPeriodicity.enuPeriodDaily
            Case enuPeriodicity.enuPeriodWeekly
                If nCompression > 15 Then nCompression = 1
            Case Else
                nCompression = 1
        End Select
        Return nCompression
    End Function

End Class
