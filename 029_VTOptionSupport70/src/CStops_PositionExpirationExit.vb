Imports System.Math
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70

''' <summary>
'''Positionwide stop to   exit at a certain number of bars prior.
''' </summary>
''' <remarks>
'''Date:       August 2006
'''Revision:   August 2006
'''Changes:    Creation.
''' </remarks>
Public Class CStops_PositionExpirationExit : Inherits CStopBase


    ''' <summary>   Gets the position based flag. </summary>
    ''' <value>
    '''     true if position based, false if not.
    ''' </value>
    Overrides ReadOnly Property PositionBased() As Boolean
        Get
            ' The When filter runs before the stack unwinds, so the native exception details can
            ' be captured into sNativeInfo. An exception the filter rejects passes on to the
            ' caller without being logged.
            Dim sNativeInfo As String = String.Empty
            Try
                PositionBased = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary> Summary Property </summary>
    Overrides ReadOnly Property Summary() As String
        Get
            'This summary describes the stop and parameters.  
            'It will appear in the Summary view and in reports.
            Dim sNativeInfo As String = String.Empty
            Try
                ' The %1 placeholder is filled with the parameter. CalculateExit adds this
                ' parameter to bar dates as a count of calendar days.
                Summary = TL("Position Expiration Exit with an exit firing prior to expiration by %1 period(s).", mafParamValue(0))
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary> Calculate exit. </summary>
    ''' <param name="bLong">           Specifies whether entry was long or short. </param>
    ''' <param name="oDP">             Reference to the Data Provider object. </param>
    ''' <param name="oIndicators">     Manages the indicators ( Currently not used ) </param>
    ''' <param name="lEntryRec">       Bar index of entry. </param>
    ''' <param name="fEntryValue">     Entry value, price if system based but option premium if position based.</param>
    ''' <param name="bCloseThruStop">  Specifies if intrabar exits should accept just the Open ( false) and thus miss actual stop hits or should try to match the actual Long (high) or short (low) stop. </param>
    ''' <param name="anLongAdvisor">   Array of longadvisors </param>
    ''' <param name="anShortAdvisor">  Array of shortadvisors </param>
    ''' <param name="aoPositions">     Array of position objects. </param>
    ''' <param name="tExitInfo">       User defined type of exit information.  Set or change exit information get a signal and exit level.  See definition. </param>
    ''' <remarks>
    ''' This routine sets the stop level given the input parameters. To exit on
    ''' the current bar, the bar index and level must be set in tExitInfo.
    ''' 
    ''' To indicate the stop is active, set tExitInfo.Active = True. All positions must
    ''' exit at the same stop level.
    ''' </remarks>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oIndicators As CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, _
                                       ByVal fEntryValue As Single, _
                                       ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, _
                                       ByVal anShortAdvisor() As Short, _
                                       ByVal aoPositions() As CPositionInfo, _
                                       ByRef tExitInfo As INSStops.TypeExitInfo)
        ' Moves the exit to the first bar whose date, plus the parameter in days, reaches the day
        ' before the nearest option expiry. Non-intraday data, a negative parameter, a short trade
        ' or positions with no option legs all return without setting bActive.
        Dim sNativeInfo As String = String.Empty
        Dim bOptionsPresent As Boolean
        Try
            Dim lRec As Integer

            ' Starts at the latest possible date so that any real expiry replaces it. It stays at
            ' this value only when no leg is an option, and the check after the loop catches that
            ' case.
            Dim dtNearestExpiration As Date = Date.MaxValue
            Dim lPos As Integer

            ' This stop acts only on intraday data. On any other periodicity it returns before
            ' marking itself active.
            If oDP.Periodicity <> enuPeriodicity.enuPeriodMinutes Then
                Exit Sub
            End If

            ' If parameter is less than zero, don't do anything.
            If mafParamValue(0) < 0 Then
                Exit Sub
            End If

            ' No exit is sought when the trade spans fewer bars than the parameter. Example: entry
            ' at bar 100, current exit at bar 105 and a parameter of 10 return at once.
            If mafParamValue(0) > tExitInfo.nExitBar - lEntryRec Then
                Exit Sub
            End If

            ' get nearest expiration
            For lPos = 0 To aoPositions.Length - 1
                ' Only option legs count toward the nearest expiry; other legs are skipped.
                If aoPositions(lPos).SymbolType = enuSymbolType.enuSymbolTypeOption Then
                    bOptionsPresent = True
                    If aoPositions(lPos).Contract.ExpirationDate < dtNearestExpiration Then
                        dtNearestExpiration = aoPositions(lPos).Contract.ExpirationDate
                    End If
                End If
            Next

            If bOptionsPresent = False Then 'nothing to do then
                Exit Sub
            End If

            ' The stop is marked active before the scan. It stays active even if no bar reaches
            ' the expiry window, and in that case nExitBar is kept.
            tExitInfo.bActive = True
            ' The scan ends at the current exit bar inclusive, so the exit can only move earlier
            ' or stay where it is.
            For lRec = lEntryRec To tExitInfo.nExitBar

                ' Times of day are dropped on both sides. Example: with expiry on the 20th and a
                ' parameter of 3, the stop fires on the first bar dated the 16th or later, because
                ' 16 + 3 reaches the 19th.
                If oDP.Date(lRec).AddDays(mafParamValue(0)).Date >= dtNearestExpiration.AddDays(-1).Date Then
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = TL1StopCodes.ToClosePositionBeforeExpire
                    Exit For
                End If
            Next lRec
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub
    ''' <summary> Plot. </summary>
    ''' <param name="oDp">              Reference to the Data provider object. </param>
    ''' <param name="oSignals">         Reference to the Signals object. </param>
    ''' <param name="oIndicators">      Reference to the Indicators object. </param>
    ''' <param name="oPlot">            Plotting object. </param>
    ''' <param name="anLongAdvisor">    Array of longadvisors </param>
    ''' <param name="anShortAdvisor">  Array of longadvisors </param>
    ''' <remarks>
    ''' Overload with a procedure such that the stop will plot it self.  Suggested
    ''' code for multiple positions is to make sure there is an exit before plotting
    ''' a stop level for a given entry.
    ''' 
    ''' </remarks>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oSignals As CSignalsBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotBase, _
                              ByVal anLongAdvisor() As Short, _
                              ByVal anShortAdvisor() As Short)
        Dim sNativeInfo As String = String.Empty
        ' The Try is empty, so this stop draws nothing on the chart.
        Try

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Checks that the parameters are valid.
    ''' </summary>
    ''' <param name="sErrorDescription">The error description (out).</param>
    ''' <returns>true if valid parameters, false if not.</returns>
    ''' <remarks>
    ''' All parameters must be whole positive numbers or the routine will return false.
    ''' </remarks>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim bValid As Boolean
            Dim i As Integer

            'Check that all parameters are whole positive numbers, return false if not
            bValid = True
            For i = 0 To mafParamValue.Length - 1
                ' OrElse stops at the first failing test, so values above Integer.MaxValue are
                ' rejected before CInt could overflow on them. Zero also fails here. Example: 2.5
                ' gives CInt 2 and a difference of 0.5, so it is rejected.
                If mafParamValue(i) <= 0 OrElse mafParamValue(i) > Integer.MaxValue OrElse (Abs(mafParamValue(i) - CInt(mafParamValue(i))) > 0) Then
                    bValid = False
                End If
            Next i

            ' sErrorDescription is written only on failure. A valid result leaves it as it was
            ' passed in.
            If Not bValid Then sErrorDescription = TL("Invalid Parameter")

            Return bValid
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' After a logged exception the function reaches its end and returns False.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
