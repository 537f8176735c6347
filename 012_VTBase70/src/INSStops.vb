Option Strict Off
Option Explicit On
''' <summary>
''' Contract for an exit (stop) rule. The Guid attribute fixes this interface's identifier, so
''' changing it gives a different identifier to anything bound to the old one.
''' </summary>
<System.Runtime.InteropServices.Guid("D2795319-4057-4414-813F-F929738CF6F6")> Public Interface INSStops

    #Region "Structures"
    ''' <summary>
    ''' This is a value type. CalculateExit takes it ByRef so the implementation's writes reach the
    ''' caller. Assigning it to another variable copies every field.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("79F0E187-5524-45ED-B3C5-3A6BA4015E3A")> Structure TypeExitInfo
        Dim nExitBar As Integer 'The Exit Bar
        Dim nSigExit As enuStops 'Exit Params Enumeration - Identifies which indicator
        Dim fCurrentLossLevel As Single 'The current Loss Level
        Dim fNextLossLevel As Single 'Used result for some Adaptive Stops - Next Loss Level
        Dim fCurrentProfitLevel As Single 'The current Profit Level 
        Dim fNextProfitLevel As Single  'Used result for some Adaptive Stops - Next Profit Level
        Dim fThreshold As Single ' Useful for chart plots
        Dim bActive As Boolean ' Stop Activated
        Dim nActiveBar As Integer ' Bar for activation
        Dim bDirection As Boolean ' False for Short, True for Long
    End Structure
    #End Region

    #Region "Enumerations"
    <System.Runtime.InteropServices.Guid("12B69EF6-9EB0-40CB-A8FA-D23B3B78FBBF")> Enum enuEntryCalcOptions
        enuHighLow
        enuClose
        enuEntry
        enuOpen
    End Enum
    #End Region

    ReadOnly Property StopLossType() As Boolean
    ''' <summary>
    ''' The advisor arrays and tExitInfo are ByRef, so the implementation can resize or replace the
    ''' caller's arrays and overwrite the caller's structure.
    ''' </summary>
    Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef tExitInfo As TypeExitInfo)
    Sub Plot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)

    #Region "Properties"
    
    Property UseClosePrice() As Boolean
    Property Unit() As enuPriceUnit
    Property EntryCalcOption() As enuEntryCalcOptions
    Property Term() As enuTerm
    
    ReadOnly Property TermUsed() As Boolean
    ReadOnly Property CalcOptionUsed() As Boolean

    ''' <summary>
    ''' fStopLevel is the only ByRef argument, so the computed level comes back through it rather
    ''' than as a return value.
    ''' </summary>
    Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean, ByVal aoPositions() As CPositionInfo)

    ReadOnly Property PriceBased() As Boolean
    ReadOnly Property ActiveOptionUsed() As Boolean
    Property Active() As Boolean
    #End Region

End Interface
