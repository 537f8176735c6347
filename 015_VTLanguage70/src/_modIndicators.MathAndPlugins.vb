' Exposes math transforms and plugin indicators as functions that return arrays. Each math wrapper
' hands the index range 0 to UBound of its input to a routine on the shared moIndicators object.
' If that call fails, the wrapper raises the module failure flag through _SetVBAFailure and
' returns a zero-filled array as long as the input. On success, most wrappers run CleanData on the
' result and raise the same flag when it returns False. Overloads without a data array pass
' SymbolData.ArrClose() to the array overload, and plugin functions pack their arguments into a
' Single array for PluginData.
Imports System.Windows.Forms
Imports Metastock.commands
Imports Metastock.VTComms40

Partial Public Module _modIndicators

#Region " Math Functions "


    '===============================================================================
    '   Function:               GetInt
    '===============================================================================

    <Editor.COTLanguageFunctions(),
    Editor.CProperty("INT", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both)>
    Public Function GetInt(ByVal afData() As Single) As Int32()
        ' Produces an Int32 array from the Single input through indInteger under the INT token.
        ' Unlike the other math wrappers it does not run CleanData, so only a failed native call
        ' raises the failure flag.
        Const PROCEDURE_NAME As String = "GetInt"

        ' Declared before the Try so that the When filter and the Catch body share it. It is
        ' handed to FilterNativeException, and whatever text it holds when the Catch runs is
        ' appended to the log after the managed stack trace.
        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim anInt() As Int32

            ' The range is inclusive from 0 to the last index: a 100-element input gives UBound 99
            ' and covers indices 0 to 99, while an empty array gives UBound -1. A Nothing input
            ' makes UBound throw before the native call. anInt is Nothing until indInteger
            ' supplies it.
            nReturn = moIndicators.indInteger(0, UBound(afData), afData, anInt)

            ' Not is bitwise on an Integer, so this branch is skipped only when nReturn is -1
            ' (True). A return of 0 gives Not 0 = -1 and enters the branch, and so does any other
            ' value; for example, 1 gives -2, which is nonzero.
            If Not (nReturn) Then
                Call _SetVBAFailure(True)
                ' ReDim without Preserve discards whatever indInteger left and allocates zeros
                ' with the input's upper bound, so 100 inputs yield 100 zeros. Callers receive an
                ' array aligned with the input rather than Nothing.
                ReDim anInt(UBound(afData))
            End If

            ' This assignment is the last statement in the Try and cannot throw, so whenever the
            ' Catch runs the function falls through End Function with its default value, Nothing.
            ' The same holds for every function in this module part.
            GetInt = anInt
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' The When clause calls FilterNativeException while the exception is being filtered,
            ' before the stack unwinds, which is when Marshal.GetExceptionPointers can still
            ' describe it. An exception the filter rejects is not caught here and propagates to
            ' the caller. Err.Number and Err.Description come from the VB Err object that entering
            ' the Catch populates.
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function
    '===============================================================================
    '   Function:               Logarithm
    '===============================================================================
    <Editor.COTLanguageFunctions(), _
    Editor.CProperty("LOG", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function Logarithm(ByVal afData() As Single) As Single()
        ' Wraps indLog under the LOG token with the shared pattern: native call over the full
        ' range, zero fallback on failure, and a CleanData check on success.
        Const PROCEDURE_NAME As String = "Logarithm"

        Dim sNativeStack As String = String.Empty

        Try

            Dim nReturn As Integer
            Dim afLOG() As Single

            nReturn = moIndicators.indLog(0, UBound(afData), afData, afLOG)

            If Not (nReturn) Then
                Call _SetVBAFailure(True)
                ReDim afLOG(UBound(afData))
            Else
                ' A False from CleanData raises the same failure flag as a native failure, but
                ' afLOG is still returned as computed rather than replaced with zeros. Only the
                ' native failure path substitutes a zero array.
                If Not VTIndi70.CIndicatorLib.CleanData(afLOG) Then
                    Call _SetVBAFailure(True)
                End If
            End If

            Logarithm = afLOG
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    '===============================================================================
    '   Function:               Logarithm10
    '===============================================================================

    <Editor.CProperty("LOG10", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
Public Function Logarithm10(ByVal afData() As Single) As Single()
        ' Wraps indLog10 under LOG10 with the same handling as Logarithm: zeros on a failed call,
        ' and the flag without replacement when CleanData returns False.
        Const PROCEDURE_NAME As String = "Logarithm10"

        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim afLOG10() As Single
            nReturn = moIndicators.indLog10(0, UBound(afData), afData, afLOG10)
            If Not (nReturn) Then
                Call _SetVBAFailure(True)
                ReDim afLOG10(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afLOG10) Then
                    Call _SetVBAFailure(True)
                End If
            End If
            Logarithm10 = afLOG10
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    '===============================================================================
    '   Function:               MidPoint
    '===============================================================================
    <Editor.CProperty("MID", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function MidPoint(ByVal nPeriods As Integer) As Single()
        ' Closing-price form of MID. It supplies SymbolData.ArrClose() as the data and leaves all
        ' computation and failure handling to the array overload. Both overloads carry the same
        ' MID attribute and differ only by parameter list.
        Const PROCEDURE_NAME As String = "MidPoint"

        Dim sNativeStack As String = String.Empty

        Try

            Dim afMID() As Single

            ' Overload resolution picks MidPoint(Single(), Integer) here because two arguments are
            ' passed, so this is not a recursive call. The failure flag and zero fallback are
            ' applied inside that overload.
            afMID = MidPoint(SymbolData.ArrClose(), nPeriods)

            Return afMID
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function


    '===============================================================================
    '   Function:               MidPoint
    '===============================================================================
    <Editor.CProperty("MID", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function MidPoint(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        ' Array form of MID. nPeriods reaches indMidPoint without any check here, so zero,
        ' negative or oversized periods are left to the native routine.
        Const PROCEDURE_NAME As String = "MidPoint"

        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim afMID() As Single

            ' The argument order for this routine is range start, range end, period, source,
            ' output; the period comes before the data.
            nReturn = moIndicators.indMidPoint(0, UBound(afData), nPeriods, afData, afMID)

            If Not (nReturn) Then
                Call _SetVBAFailure(True)
                ReDim afMID(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afMID) Then
                    Call _SetVBAFailure(True)
                End If
            End If
            MidPoint = afMID
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    '===============================================================================
    '   Function:               Mode
    '===============================================================================
    <Editor.CProperty("MODE", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function Mode(ByVal nPeriods As Integer, ByVal nType As Integer) As Single()
        ' Closing-price form of MODE, forwarding nPeriods and nType unchanged to the array
        ' overload.
        Const PROCEDURE_NAME As String = "Mode"

        Dim sNativeStack As String = String.Empty

        Try
            Dim afMODE() As Single

            afMODE = Mode(SymbolData.ArrClose(), nPeriods, nType)

            Return afMODE
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function


    '===============================================================================
    '   Function:               Mode
    '===============================================================================
    <Editor.COTLanguageFunctions(), _
    Editor.CProperty("MODE", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function Mode(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nType As Integer) As Single()
        ' Array form of MODE. nPeriods and nType are passed straight to indMode without range
        ' checks here, so which values are accepted is decided by indMode.
        Const PROCEDURE_NAME As String = "Mode"

        Dim sNativeStack As String = String.Empty

        Try

            Dim nReturn As Integer
            Dim afMODE() As Single

            ' indMode takes the type after the period and before the source array. Swapping
            ' nPeriods and nType would compile silently, since both are Integer.
            nReturn = moIndicators.indMode(0, UBound(afData), nPeriods, nType, afData, afMODE)

            If Not (nReturn) Then
                Call _SetVBAFailure(True)
                ReDim afMODE(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afMODE) Then
                    Call _SetVBAFailure(True)
                End If
            End If
            Mode = afMODE
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function
    '===============================================================================
    '   Function:               Power
    '===============================================================================

    <Editor.CProperty("POWER", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function Power(ByVal afData() As Single, ByVal dblExponent As Double) As Single()
        ' Applies indRaiseToPower under POWER. The exponent is a Double while the data and result
        ' are Single, so the exponent is not narrowed before the native call.
        Const PROCEDURE_NAME As String = "Power"

        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim afPOWER() As Single

            ' The argument order is start, end, exponent, source, output.
            nReturn = moIndicators.indRaiseToPower(0, UBound(afData), dblExponent, afData, afPOWER)

            If Not (nReturn) Then
                Call _SetVBAFailure(True)
                ReDim afPOWER(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afPOWER) Then
                    Call _SetVBAFailure(True)
                End If
            End If

            Power = afPOWER
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function
    '===============================================================================
    '   Function:               Round
    '===============================================================================

    <Editor.CProperty("ROUND", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function Round(ByVal afData() As Single) As Single()
        ' Wraps indRoundTheArray under ROUND. The result stays a Single array, unlike the Int32
        ' output of GetInt.
        Const PROCEDURE_NAME As String = "Round"

        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim afROUND() As Single

            nReturn = moIndicators.indRoundTheArray(0, UBound(afData), afData, afROUND)

            If Not (nReturn) Then
                Call _SetVBAFailure(True)
                ReDim afROUND(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afROUND) Then
                    Call _SetVBAFailure(True)
                End If
            End If

            Round = afROUND
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    '===============================================================================
    '   Function:               Sine
    '===============================================================================

    <Editor.CProperty("SIN", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function Sine(ByVal afData() As Single) As Single()
        ' Wraps indSine under SIN with the shared failure handling.
        Const PROCEDURE_NAME As String = "Sin"

        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim afSIN() As Single

            nReturn = moIndicators.indSine(0, UBound(afData), afData, afSIN)

            If Not (nReturn) Then

                Call _SetVBAFailure(True)
                ReDim afSIN(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afSIN) Then
                    Call _SetVBAFailure(True)
                End If
            End If

            Sine = afSIN
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    '===============================================================================
    '   Function:               SineH
    '===============================================================================

    <Editor.CProperty("SINH", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function SineH(ByVal afData() As Single) As Single()
        ' Wraps indSineH under SINH; the same zero fallback and CleanData check apply.
        Const PROCEDURE_NAME As String = "SinH"

        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim afSINH() As Single

            nReturn = moIndicators.indSineH(0, UBound(afData), afData, afSINH)

            If Not (nReturn) Then
                Call _SetVBAFailure(True)
                ReDim afSINH(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afSINH) Then
                    Call _SetVBAFailure(True)
                End If
            End If

            SineH = afSINH
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    '===============================================================================
    '   Function:               SquareRoot
    '===============================================================================

    <Editor.COTLanguageFunctions(), _
     Editor.CProperty("SQRT", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function SquareRoot(ByVal afData() As Single) As Single()
        ' Wraps indSquareRoot under SQRT. When CleanData returns False for the output, the failure
        ' flag is raised but this method still returns the array it received.
        Const PROCEDURE_NAME As String = "SquareRoot"

        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim afSQRT() As Single

            nReturn = moIndicators.indSquareRoot(0, UBound(afData), afData, afSQRT)

            If Not (nReturn) Then
                Call _SetVBAFailure(True)
                ReDim afSQRT(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afSQRT) Then
                    Call _SetVBAFailure(True)
                End If
            End If

            SquareRoot = afSQRT
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    '===============================================================================
    '   Function:               Summation
    '===============================================================================
    <Editor.COTLanguageFunctions(), _
     Editor.CProperty("SUM", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function Summation(ByVal nPeriods As Integer) As Single()
        ' Closing-price form of SUM. The array overload does the work, and any failure flag is
        ' raised there.
        Const PROCEDURE_NAME As String = "Summation"

        Dim sNativeStack As String = String.Empty

        Try

            Dim afSUM() As Single


            afSUM = Summation(SymbolData.ArrClose(), nPeriods)

            Return afSUM
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    '===============================================================================
    '   Function:               Summation
    '===============================================================================
    <Editor.CProperty("SUM", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function Summation(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        ' Array form of SUM over nPeriods through indSummation. The period is passed on without
        ' checks.
        Const PROCEDURE_NAME As String = "Summation"

        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim afSUM() As Single

            ' A failed call yields zeros sized to the input: for a 20-element close array, UBound
            ' is 19 and the fallback is 20 zeros.
            nReturn = moIndicators.indSummation(0, UBound(afData), nPeriods, afData, afSUM)

            If Not (nReturn) Then

                Call _SetVBAFailure(True)
                ReDim afSUM(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afSUM) Then
                    Call _SetVBAFailure(True)
                End If
            End If

            Summation = afSUM
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    '===============================================================================
    '   Function:               Tangent
    '===============================================================================
    <Editor.COTLanguageFunctions(), _
    Editor.CProperty("TAN", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function Tangent(ByVal afData() As Single) As Single()
        ' Wraps indTan under TAN with the shared handling.
        Const PROCEDURE_NAME As String = "Tangent"

        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim afTAN() As Single

            nReturn = moIndicators.indTan(0, UBound(afData), afData, afTAN)

            If Not (nReturn) Then

                Call _SetVBAFailure(True)
                ReDim afTAN(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afTAN) Then
                    Call _SetVBAFailure(True)
                End If
            End If

            Tangent = afTAN
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    '===============================================================================
    '   Function:               Tangenth
    '===============================================================================
    <Editor.COTLanguageFunctions(), _
    Editor.CProperty("TANH", "", "Math", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function Tangenth(ByVal afData() As Single) As Single()
        ' Wraps indTanH under TANH, following the same pattern as Tangent.
        Const PROCEDURE_NAME As String = "Tangenth"

        Dim sNativeStack As String = String.Empty

        Try
            Dim nReturn As Integer
            Dim afTANH() As Single

            nReturn = moIndicators.indTanH(0, UBound(afData), afData, afTANH)

            If Not (nReturn) Then
                Call _SetVBAFailure(True)
                ReDim afTANH(UBound(afData))
            Else
                If Not VTIndi70.CIndicatorLib.CleanData(afTANH) Then
                    Call _SetVBAFailure(True)
                End If
            End If

            Tangenth = afTANH
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

#End Region


#Region " Other Plugin Indicators "

    ''' <summary>
    ''' The plugin functions do not call _SetVBAFailure or CleanData themselves and return whatever
    ''' PluginData gives. Alongside the TB token and the Plugins category, the attribute's second
    ''' argument names a library-qualified class.
    ''' </summary>
    <Editor.CProperty("TB", "VTTrendBreak70.CTBIndicator", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function TrendBreak(ByVal nPeriod As Integer) As Single()

        Const PROCEDURE_NAME As String = "TrendBreak"

        Dim sNativeStack As String = String.Empty

        Try
            ' New Single(0) makes a one-element array with upper bound 0. nPeriod widens from
            ' Integer to Single, which is exact for magnitudes up to 16,777,216. PluginData is
            ' called with the string "TB Indicator", which differs from the TB token in the
            ' attribute.
            Return PluginData("TB Indicator", True, New Single(0) {nPeriod})
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' PRT token, routed to PluginData under the string "Price Retracement".
    ''' </summary>
    <Editor.COTLanguageFunctions(), _
    Editor.CProperty("PRT", "TradabilityIndex70.CPriceRetracement", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function PriceRetracement(ByVal nPoint As Integer, ByVal nPriceType As Integer) As Single()
        Const PROCEDURE_NAME As String = "PriceRetracement"

        Dim sNativeStack As String = String.Empty

        Try
            ' New Single(1) holds two elements, indices 0 and 1, filled by position: nPoint, then
            ' nPriceType. Reordering the initializer changes which value sits at each index.
            Return PluginData("Price Retracement", True, New Single(1) {nPoint, nPriceType})
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' RET token, using the same two-element packing as PriceRetracement.
    ''' </summary>
    <Editor.COTLanguageFunctions(), _
    Editor.CProperty("RET", "TradabilityIndex70.CRetracement", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function Retracement(ByVal nTerm As Integer, ByVal nPoint As Integer) As Single()
        Const PROCEDURE_NAME As String = "Retracement"

        Dim sNativeStack As String = String.Empty

        Try
            ' Index 0 is nTerm and index 1 is nPoint, so nPoint sits at a different index here
            ' than in PriceRetracement, where it is at index 0.
            Return PluginData("Retracement", True, New Single(1) {nTerm, nPoint})
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' TI token; this is the only plugin here that mixes Integer periods with a Single level in one
    ''' parameter array.
    ''' </summary>
    <Editor.CProperty("TI", "TradabilityIndex70.CTradabilityIndex", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function TradabilityIndex(ByVal nLookbackPeriod As Integer, ByVal nShortPeriod As Integer, ByVal nLongPeriod As Integer, ByVal fTILevel As Single) As Single()
        Const PROCEDURE_NAME As String = "TradabilityIndex"

        Dim sNativeStack As String = String.Empty

        Try
            ' New Single(3) holds four values: the three Integer periods widen to Single at
            ' indices 0 to 2, and fTILevel is stored as given at index 3.
            Return PluginData("Tradability Index Filter", True, New Single(3) {nLookbackPeriod, nShortPeriod, nLongPeriod, fTILevel})
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' KST token, taking six Integer parameters.
    ''' </summary>
    <Editor.CProperty("KST", "VTPring70.CIndKnowSureThing", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
    Public Function KnowSureThing(ByVal nROCPeriod1 As Integer, ByVal nROCPeriod2 As Integer, ByVal nROCPeriod3 As Integer, ByVal nROCPeriod4 As Integer, ByVal nSMAPeriod1 As Integer, ByVal nSMAPeriod2 As Integer) As Single()
        Const PROCEDURE_NAME As String = "KnowSureThing"

        Dim sNativeStack As String = String.Empty

        Try
            ' New Single(5) holds six values at indices 0 to 5: the four ROC periods first, then
            ' the two SMA periods.
            Return PluginData("Know Sure Thing", True, New Single(5) {nROCPeriod1, nROCPeriod2, nROCPeriod3, nROCPeriod4, nSMAPeriod1, nSMAPeriod2})
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function

    ''' <summary>
    ''' KSTH takes the six KnowSureThing parameters plus two more, in the same leading positions.
    ''' </summary>
    <Editor.COTLanguageFunctions(), _
     Editor.CProperty("KSTH", "VTPring70.CIndKnowSureThingHistogram", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function KnowSureThingHistogram(ByVal nROCPeriod1 As Integer, ByVal nROCPeriod2 As Integer, ByVal nROCPeriod3 As Integer, ByVal nROCPeriod4 As Integer, ByVal nSMAPeriod1 As Integer, ByVal nSMAPeriod2 As Integer, ByVal nHistPeriod1 As Integer, ByVal nHistPeriod2 As Integer) As Single()
        Const PROCEDURE_NAME As String = "KnowSureThingHistogram"

        Dim sNativeStack As String = String.Empty

        Try
            ' New Single(7) gives eight elements. Indices 0 to 5 match the KnowSureThing layout,
            ' and indices 6 and 7 hold nHistPeriod1 and nHistPeriod2.
            Return PluginData("Know Sure Thing Histogram", True, New Single(7) {nROCPeriod1, nROCPeriod2, nROCPeriod3, nROCPeriod4, nSMAPeriod1, nSMAPeriod2, nHistPeriod1, nHistPeriod2})
        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try
    End Function
    ''' <summary>
    ''' GAMSOsc token; this is the only function here with no parameters.
    ''' </summary>
    <Editor.CProperty("GAMSOsc", "VTGMMA70.CGAMSOInd", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both), _
     Editor.COTLanguageFunctions()> _
     Public Function GAMSOscillator() As Single()
        Const PROCEDURE_NAME As String = "GAMSOscillator"

        Dim sNativeStack As String = String.Empty

        Try
            ' No parameter array is passed, so this call relies on PluginData accepting only a
            ' name and the flag.
            Return PluginData("GAMS Oscillator", True)

        Catch ex As Exception When VTBase70.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call VTBase70.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeStack)
        End Try

    End Function

#End Region

End Module
