' Declares a module-wide security reference and, for use inside this assembly, entry points into
' the native VTIndi70.dll that compute price and volume indicators. Each declaration maps a
' managed name ending in CPP to a native export through Alias. Period counts and the record count
' are passed ByVal, and each data series is passed ByRef as a Single, so the native routine
' receives the address where that series starts and writes its results into buffers the caller
' supplies. Some routines read a series that another one produces, such as the averaged input of
' the bull and bear power routines.
Option Strict Off
Option Explicit On

Imports System.Math

Imports VTIndi70.modConst
Imports VTBase70.modStruct
Imports VTUtility70.modStruct

''' <summary>
''' Module members are shared, so goSecurity and every declaration are reached without creating an
''' instance.
''' </summary>
Module modMain

    ''' <summary>
    ''' One slot is shared by the whole program; it starts as Nothing, and every reader sees
    ''' whichever object was last assigned.
    ''' </summary>
    Public goSecurity As CSecurity

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '* Declarations of unmanaged C++ Indicator functions *'

    'Indicators (alphabetically)
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Friend Declare Function indAccumDistCPP Lib "VTIndi70.dll" Alias "indAccumDist" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByRef afVolume As Single, ByRef afAccumDist As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' One period count fills four output series, and each output buffer must hold lNumRec values
    ''' because the native side gets only a start address and a count, with no managed array bounds.
    ''' </summary>
    Friend Declare Function indADXCPP Lib "VTIndi70.dll" Alias "indADX" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afAccumDist As Single, ByRef afPlusDIp As Single, ByRef afMinusDIp As Single, ByRef afADXR As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' This routine takes an already averaged series as input instead of a period, so that series
    ''' must be computed first over the same lNumRec records, for example by indExpMovAvgCPP.
    ''' </summary>
    Friend Declare Function indBearPowerCPP Lib "VTIndi70.dll" Alias "indBearPower" (ByRef afLow As Single, ByRef afExpMovAvg As Single, ByRef afBearPower As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' This matches indBearPowerCPP with highs in place of lows, and its averaged input must
    ''' likewise be computed first.
    ''' </summary>
    Friend Declare Function indBullPowerCPP Lib "VTIndi70.dll" Alias "indBullPower" (ByRef afHigh As Single, ByRef afExpMovAvg As Single, ByRef afBullPower As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indCCICPP Lib "VTIndi70.dll" Alias "indCci" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afCCI As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' It has the same signature as indCCICPP but binds a different export; the Alias text must
    ''' match the export name exactly, case included, or the first call throws
    ''' EntryPointNotFoundException.
    ''' </summary>
    Friend Declare Function indCCIDalrizaCPP Lib "VTIndi70.dll" Alias "indCciDalriza" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afCCI As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indChaikinOscCPP Lib "VTIndi70.dll" Alias "indChaikinOsc" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByRef afVolume As Single, ByRef afChaikinOsc As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' Integer is 32 bits in VB.NET, which matches a native int for lPeriod and lNumRec.
    ''' </summary>
    Friend Declare Function indExpMovAvgCPP Lib "VTIndi70.dll" Alias "indExpMovAvg" (ByRef afHigh As Single, ByVal lPeriod As Integer, ByRef afExpMovAvg As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indMacdCPP Lib "VTIndi70.dll" Alias "indMacd" (ByRef afHigh As Single, ByVal nPeriod1 As Integer, ByVal nPeriod2 As Integer, ByRef afMACD As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indMomentumCPP Lib "VTIndi70.dll" Alias "indMomentum" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afMomentum As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indMoneyFlowIndexCPP Lib "VTIndi70.dll" Alias "indMoneyFlowIndex" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByRef afVolume As Single, ByVal nPeriods As Integer, ByRef afMOneyFlowIndex As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indNegVolIndexCPP Lib "VTIndi70.dll" Alias "indNegVolIndex" (ByRef afClose As Single, ByRef afVolume As Single, ByRef afNegVolIndex As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indPosVolIndexCPP Lib "VTIndi70.dll" Alias "indPosVolIndex" (ByRef afClose As Single, ByRef afVolume As Single, ByRef afPosVolIndex As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indOnBalanceVolCPP Lib "VTIndi70.dll" Alias "indOnBalanceVol" (ByRef afClose As Single, ByRef afVolume As Single, ByRef afOnBalanceVol As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indPriceRateOfChangeCPP Lib "VTIndi70.dll" Alias "indPriceRateOfChange" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afPriceRateOfChange As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' anTBO is ByRef Short, so its buffer must be an array of 16-bit values, unlike the Single
    ''' series around it; slope and intercept come back as two separate series.
    ''' </summary>
    Friend Declare Function indRegLineCPP Lib "VTIndi70.dll" Alias "indRegLine" (ByRef afClose As Single, ByRef anTBO As Short, ByVal nPeriods As Integer, ByRef afSlope As Single, ByRef afIntercept As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indRelStrengthIndexCPP Lib "VTIndi70.dll" Alias "indRelStrengthIndex" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afRelStrengthIndex As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indSimpleMovAvgCPP Lib "VTIndi70.dll" Alias "indSimpleMovAvg" (ByRef afHigh As Single, ByVal lPeriod As Integer, ByRef afMovAvg As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indStdDevCPP Lib "VTIndi70.dll" Alias "indStdDev" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afStdDev As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indStdErrCPP Lib "VTIndi70.dll" Alias "indStdErr" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afStdErrReg As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indStdErrRegCPP Lib "VTIndi70.dll" Alias "indStdErrReg" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afStdErrReg As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indStochasticCPP Lib "VTIndi70.dll" Alias "indStochastic" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nKPeriods As Integer, ByVal nKSlowingPeriods As Integer, ByVal nDPeriods As Integer, ByRef afPercK As Single, ByRef afPercD As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indTrixCPP Lib "VTIndi70.dll" Alias "indTrix" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afTrix As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indTrixMomentumCPP Lib "VTIndi70.dll" Alias "indTrixMomentum" (ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afTrixMomentum As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' With 100 records, pass the first element of two arrays each sized for at least 100 Singles;
    ''' passing a lone Single variable would let the native code read and write past it.
    ''' </summary>
    Friend Declare Function indVarianceCPP Lib "VTIndi70.dll" Alias "indVariance" (ByRef afValues As Single, ByVal nPeriods As Integer, ByRef afVariance As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' nType comes after lNumRec, an order unlike the other declarations, and swapping the two
    ''' arguments would still compile because both are Integer.
    ''' </summary>
    Friend Declare Function indVolAccumulationCPP Lib "VTIndi70.dll" Alias "indVolAccumulation" (ByRef afOpen As Single, ByRef afClose As Single, ByRef afHigh As Single, ByRef afLow As Single, ByRef afVolume As Single, ByVal nPeriods As Integer, ByRef afVolAccumulation As Single, ByVal lNumRec As Integer, ByVal nType As Integer) As Integer
    Friend Declare Function indVolOscCPP Lib "VTIndi70.dll" Alias "indVolOsc" (ByRef afVolume As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByRef afVolOsc As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indWeightedMovAvgCPP Lib "VTIndi70.dll" Alias "indWeightedMovAvg" (ByRef afHigh As Single, ByVal lPeriod As Integer, ByRef afWeightedMovAvg As Single, ByVal lNumRec As Integer) As Integer
    Friend Declare Function indWILLRCPP Lib "VTIndi70.dll" Alias "indWILLR" (ByRef afHigh As Single, ByRef afLow As Single, ByRef afClose As Single, ByVal nPeriods As Integer, ByRef afExpMovAvg As Single, ByVal lNumRec As Integer) As Integer
    ''' <summary>
    ''' Peaks and valleys come back in Integer buffers rather than Single ones, while fScalePercent
    ''' is passed by value as a Single.
    ''' </summary>
    Friend Declare Function indZigZagOldCPP Lib "VTIndi70.dll" Alias "indZigZagOld" (ByRef afHigh As Single, ByRef afLow As Single, ByVal fScalePercent As Single, ByRef anPeaks As Integer, ByRef anValleys As Integer, ByVal lNumRec As Integer) As Integer

End Module
