' Declares the contract for a library of technical-indicator and array-math routines; the
' interface itself contains no computation. Nearly every member has the same shape: a start
' record, then a record count or a value named lEndRec, then input arrays, then period or option
' values, then one or more output arrays, and it returns a Boolean. Every array parameter is
' ByRef, so an implementation may reassign or ReDim any of them and the caller sees the new array.
' A few members return their result directly, as a Single or as a new Single array. The interface
' has no properties, so it holds no shared state and requires no order of calls.
Option Strict On
Option Explicit On

Imports System

''' <summary>
''' The Guid attribute fixes the COM interface identifier. COM clients bind to this value and to the
''' order of the members below. If members are reordered, inserted or removed while this GUID stays
''' the same, already-compiled early-bound COM clients will call the wrong slots.
''' </summary>
<System.Runtime.InteropServices.Guid("266A69FB-98C3-4228-8776-E76B07152901")> _
Public Interface INSIndicatorLib

    ''' <summary>
    ''' Has no period parameter. The output is defined by the four input arrays over the record
    ''' window alone. All four inputs are Single arrays, so passing them in the wrong order still
    ''' compiles.
    ''' </summary>
    Function indAccumDist( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByRef afVolume() As Single, _
                                        ByRef afAccumDist() As Single) As Boolean
    ''' <summary>
    ''' One lPeriods value drives all four output arrays. Through this signature, ADXR or the
    ''' directional lines cannot be given a different length. Separate entry points for the two
    ''' directional lines appear further down, and each takes its own period.
    ''' </summary>
    Function indADX( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afADX() As Single, _
                                        ByRef afADXR() As Single, _
                                        ByRef afPlusDIp() As Single, _
                                        ByRef afMinusDIp() As Single) As Boolean
    ''' <summary>
    ''' Mirrors indBullPower, except that this member reads a low array where the other reads a high
    ''' array. Both are Single arrays, so swapping the two calls or their first array compiles
    ''' without any warning.
    ''' </summary>
    Function indBearPower( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afBearPower() As Single) As Boolean
    ''' <summary>
    ''' Has the same shape as indBearPower: one price array, a close array, a period and one output.
    ''' </summary>
    Function indBullPower( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afBullPower() As Single) As Boolean
    ''' <summary>
    ''' indCCIDalriza takes the same inputs as a separate entry point, and nothing here makes the
    ''' two return the same values.
    ''' </summary>
    Function indCCI( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afCCI() As Single) As Boolean
    ''' <summary>
    ''' The period parameter is named nPeriods here and lPeriods in indCCI. A call that uses named
    ''' arguments written for one member will therefore fail to compile against the other, even
    ''' though positional calls are interchangeable.
    ''' </summary>
    Function indCCIDalriza( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByVal nPeriods As Integer, _
                                        ByRef afCCI() As Single) As Boolean
    ''' <summary>
    ''' Has no period parameters at all, unlike most of the oscillators here. Whatever look-back it
    ''' uses is not adjustable through this signature.
    ''' </summary>
    Function indChaikinOsc( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByRef afVolume() As Single, _
                                        ByRef afChaikinOsc() As Single) As Boolean
    ''' <summary>
    ''' The input is a generic value array, not a price-specific one. Any Single series, including
    ''' the output of another member, can be smoothed with it.
    ''' </summary>
    Function indExpMovAvg( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afValues() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afExpMovAvg() As Single) As Boolean
    ''' <summary>
    ''' The only input array is named afHigh, but its type is plain Single(), so any series can be
    ''' passed in. lPeriod1 and lPeriod2 are both Integer and positional, and the signature does not
    ''' say which must be shorter. Swapping them compiles silently.
    ''' </summary>
    Function indMACD( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByVal lPeriod1 As Integer, _
                                        ByVal lPeriod2 As Integer, _
                                        ByRef afMACD() As Single) As Boolean
    ''' <summary>
    ''' Takes one close array and one period, the same shape as indPriceRateOfChange. A call can be
    ''' switched between the two without changing its arguments.
    ''' </summary>
    Function indMomentum( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afMomentum() As Single) As Boolean
    ''' <summary>
    ''' The output parameter carries the same name, afAccumDist, as the output of indAccumDist.
    ''' Unlike that member, this one also takes a period after the volume array.
    ''' </summary>
    Function indMoneyFlowIndex( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByRef afVolume() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afAccumDist() As Single) As Boolean
    ''' <summary>
    ''' Has the same parameter shape as indNegVolumeIndex declared further down: close, volume,
    ''' output. Nothing in the signatures stops a caller from using one where the other was meant.
    ''' </summary>
    Function indNegVolumeIndexExp( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, _
                                        ByRef afVolume() As Single, _
                                        ByRef afNegVolume() As Single) As Boolean
    ''' <summary>
    ''' Counterpart of indNegVolumeIndexExp, with an identical argument list. It also matches
    ''' indPosVolumeIndex declared further down.
    ''' </summary>
    Function indPosVolumeIndexExp( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, _
                                        ByRef afVolume() As Single, _
                                        ByRef afPosVolume() As Single) As Boolean
    ''' <summary>
    ''' Takes close and volume with no period, so the output covers the whole record window with no
    ''' look-back setting.
    ''' </summary>
    Function indOnBalanceVol( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, _
                                        ByRef afVolume() As Single, _
                                        ByRef afOBVolume() As Single) As Boolean
    Function indPriceRateOfChange( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afROC() As Single) As Boolean
    ''' <summary>
    ''' Alongside the close series, takes an Integer array, anTBO, which is read as input. It
    ''' returns two parallel output arrays, slope and intercept, for the single lPeriods value.
    ''' </summary>
    Function indLeastSquaresFit( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef anTBO() As Integer, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afSlope() As Single, _
                                        ByRef afIntercept() As Single) As Boolean
    Function indRelStrengthIndex( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afRSI() As Single) As Boolean

    ''' <summary>
    ''' Shares its exact shape (values, period, output) with indExpMovAvg, indWeightedMovAvg,
    ''' indStdDev, indVariance and indStdErrReg. All of them are swappable at a call site without
    ''' type errors.
    ''' </summary>
    Function indSimpleMovAvg( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afValues() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afMovAvg() As Single) As Boolean

    ''' <summary>
    ''' indVariance has the identical argument list, so switching between the two changes only the
    ''' member name.
    ''' </summary>
    Function indStdDev( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afValues() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afStdDev() As Single) As Boolean
    Function indStdErrReg( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afValues() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afStdErr() As Single) As Boolean
    ''' <summary>
    ''' Takes three Integer periods in a row: K, K slowing, D. They are positional and share one
    ''' type, so a misordered call compiles. The two outputs come back in K then D order.
    ''' </summary>
    Function indStochastic( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriodK As Integer, _
                                        ByVal lPeriodKSlow As Integer, _
                                        ByVal lPeriodD As Integer, _
                                        ByRef afKPerc() As Single, _
                                        ByRef afDPerc() As Single) As Boolean
    ''' <summary>
    ''' indTrixMomentum below takes the same four arguments, so the two differ only in what they
    ''' write to the output.
    ''' </summary>
    Function indTrix( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afTrix() As Single) As Boolean
    Function indTrixMomentum( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afTrixMomentum() As Single) As Boolean
    Function indVariance( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afValues() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afVariance() As Single) As Boolean
    ''' <summary>
    ''' lType is a plain Integer, so the compiler enforces no range on it. This is one of the few
    ''' members that reads an open array, and it reads all five price/volume arrays.
    ''' </summary>
    Function indVolAccumulation( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afOpen() As Single, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByRef afVolume() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByVal lType As Integer, _
                                        ByRef afVolAccumulation() As Single) As Boolean
    ''' <summary>
    ''' Two Integer periods with the same type and no stated order. indPercentageVolumeOscillator
    ''' further down has the identical shape.
    ''' </summary>
    Function indVolOsc( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afVolume() As Single, _
                                        ByVal lPeriods1 As Integer, _
                                        ByVal lPeriods2 As Integer, _
                                        ByRef afVolOsc() As Single) As Boolean
    Function indWeightedMovAvg( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afValues() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afWeightedMovAvg() As Single) As Boolean
    Function indWillR( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByRef afClose() As Single, _
                                        ByVal lPeriods As Integer, _
                                        ByRef afWILLR() As Single) As Boolean
    ''' <summary>
    ''' The results come back as Integer arrays, not Single arrays, so they cannot hold fractional
    ''' values. Their element type and names match the peak and valley inputs of
    ''' indFibonacciRetracements, so these outputs can be passed straight into that member.
    ''' </summary>
    Function indZigZagOld( _
                                        ByVal lStartRec As Integer, ByVal lNumRec As Integer, _
                                        ByRef afHigh() As Single, _
                                        ByRef afLow() As Single, _
                                        ByVal fPercentAdjusted As Single, _
                                        ByRef anPeaks() As Integer, _
                                        ByRef anValleys() As Integer) As Boolean


    ''' <summary>
    ''' Returns the result as a Single rather than writing it to an output array and returning a
    ''' Boolean. No separate status flag comes back. The input is still ByRef even though the answer
    ''' is returned by value.
    ''' </summary>
    Function indMin( _
                                        ByVal lStartRec As Integer, _
                                        ByVal lNumRec As Integer, _
                                        ByRef afValues() As Single) As Single

    ''' <summary>
    ''' Has the same shape as indMin: a window and one array in, one Single out.
    ''' </summary>
    Function indMax( _
                                        ByVal lStartRec As Integer, _
                                        ByVal lNumRec As Integer, _
                                        ByRef afValues() As Single) As Single

    ''' <summary>
    ''' Compares two input arrays over the window and returns a newly returned Single array. The
    ''' caller does not need to allocate an output array first.
    ''' </summary>
    Function indMinArray( _
                                        ByVal lStartRec As Integer, _
                                        ByVal lNumRec As Integer, _
                                        ByRef afValues1() As Single, _
                                        ByRef afValues2() As Single) As Single()

    ''' <summary>
    ''' Counterpart of indMinArray, with the same two-input, array-returning shape.
    ''' </summary>
    Function indMaxArray( _
                                        ByVal lStartRec As Integer, _
                                        ByVal lNumRec As Integer, _
                                        ByRef afValues1() As Single, _
                                        ByRef afValues2() As Single) As Single()


    ''' <summary>
    ''' The volume array is named afVol here, where most members call it afVolume. The name does not
    ''' affect positional calls.
    ''' </summary>
    Function indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afEOM() As Single) As Boolean
    Function indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
    Function indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
    Function indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afVPT() As Single) As Boolean
    ''' <summary>
    ''' Takes two independent Integer periods, one for the true-range step and one for the median.
    ''' Both are positional, so swapping them compiles.
    ''' </summary>
    Function indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, ByRef afVolatilityBreak() As Single) As Boolean
    ''' <summary>
    ''' Adds an accumulation period to the argument list of indSwingIndex. Both members take the
    ''' limit move as a Single, not as an Integer.
    ''' </summary>
    Function indAccumulationSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fLimitMove As Single, ByRef afAccSwingIndex() As Single) As Boolean
    ''' <summary>
    ''' Derives three outputs (up, down and oscillator) from one value array and one period.
    ''' </summary>
    Function indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean
    Function indBalanceOfPower(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afBOP() As Single) As Boolean
    Function indChaikinVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriod As Integer, ByRef afChaikinVolatility() As Single) As Boolean
    Function indDetrendedPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afDPO() As Single) As Boolean
    Function indForceIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afForceIndex() As Single) As Boolean
    ''' <summary>
    ''' One period drives both channel lines, which come back in two separate arrays, the upper one
    ''' first.
    ''' </summary>
    Function indKeltnerChannel(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afKeltnerChUp() As Single, ByRef afKeltnerChDown() As Single) As Boolean
    ''' <summary>
    ''' Takes three Integer periods but writes a single output array. The order of the three periods
    ''' is only positional.
    ''' </summary>
    Function indMACDHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afValues() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afMACDValues() As Single) As Boolean
    Function indMedianPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afMedianPrice() As Single) As Boolean
    Function indPercentageVolumeOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afVolume() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afPercentageVolOsc() As Single) As Boolean
    ''' <summary>
    ''' The periods are named short then long. Both are Integer, so the compiler cannot catch a
    ''' reversed pair.
    ''' </summary>
    Function indPriceOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriodShort As Integer, ByVal lPeriodLong As Integer, ByRef afPriceOscillator() As Single) As Boolean
    ''' <summary>
    ''' The second period is used for the standard-deviation step. Like the first, it is an Integer,
    ''' so the two can be swapped by mistake.
    ''' </summary>
    Function indRelativeVolatilityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal lStdDevPeriods As Integer, ByRef afRVI() As Single) As Boolean
    Function indSwingIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fLimitMove As Single, ByRef afSwingIndex() As Single) As Boolean
    Function indTradingChannelIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByRef afTCI() As Single) As Boolean
    ''' <summary>
    ''' Major period comes first, then minor period. This is the reverse of the short-then-long
    ''' naming used by indPriceOscillator.
    ''' </summary>
    Function indTrendIntensityIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lMajorPeriod As Integer, ByVal lMinorPeriod As Integer, ByRef afTII() As Single) As Boolean
    Function indTriangularMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afTMA() As Single) As Boolean
    Function indTypicalPrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTypicalPrice() As Single) As Boolean
    ''' <summary>
    ''' Three Integer periods with no stated ordering between them, followed by a single output.
    ''' </summary>
    Function indUltimateOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod1 As Integer, ByVal lPeriod2 As Integer, ByVal lPeriod3 As Integer, ByRef afUltimateOsc() As Single) As Boolean
    Function indVerticalHorizontalFilter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVHF() As Single) As Boolean
    Function indVolatilityRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afVolatilityRatio() As Single) As Boolean
    ''' <summary>
    ''' lVolPeriods and lMAPeriods are separate look-backs passed in that order.
    ''' </summary>
    Function indVolatilityPriceRatio(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lVolPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afVolatilityPriceRatio() As Single) As Boolean
    Function indWildersVolatility(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriod As Integer, ByRef afWVI() As Single) As Boolean
    Function indZeroLagExponentialMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lPeriod As Integer, ByRef afZEMA() As Single) As Boolean
    ''' <summary>
    ''' indLowestLow takes the matching low array with the same period-and-output shape.
    ''' </summary>
    Function indHighestHigh(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByVal lPeriods As Integer, ByRef afHighestHigh() As Single) As Boolean
    ''' <summary>
    ''' nUnits is typed as enuPriceUnit. Under Option Strict On, passing a raw Integer requires an
    ''' explicit conversion. The two Booleans choose independently whether up gaps and down gaps are
    ''' counted. lATRPeriods is a separate look-back from lPeriods.
    ''' </summary>
    Function indGapCounter(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fValue As Single, ByVal nUnits As enuPriceUnit, ByVal lATRPeriods As Integer, ByVal bCountGapUp As Boolean, ByVal bCountGapDown As Boolean, ByRef afCount() As Single) As Boolean
    Function indLowestLow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afLow() As Single, ByVal lPeriods As Integer, ByRef afLowestLow() As Single) As Boolean
    ''' <summary>
    ''' Here lPeriods comes before the arrays, unlike most members. The target and reference series
    ''' are both Single arrays, so exchanging them compiles but changes which series is measured
    ''' against which.
    ''' </summary>
    Function indBeta(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afBeta() As Single) As Boolean
    ''' <summary>
    ''' The four outputs have generic names, afDest1 to afDest4, so the signature alone does not
    ''' show which band lands in which array.
    ''' </summary>
    Function indBollingerBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fDeviations As Single, ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single) As Boolean
    Function indChoppiness(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afChoppiness() As Single) As Boolean
    ''' <summary>
    ''' Same argument order as indBeta, with lPeriods before the arrays. nUnitType is an enum, so
    ''' under Option Strict On an Integer argument must be converted explicitly.
    ''' </summary>
    Function indRelativeStrength(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByVal nUnitType As enuUnitType, ByRef afTargetClose() As Single, ByRef afReferenceClose() As Single, ByRef afRelativeStrength() As Single) As Boolean
    ''' <summary>
    ''' Takes only a close series and no period, so there is no look-back to set.
    ''' </summary>
    Function indRunningAveragePrice(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afRunAvgPrice() As Single) As Boolean
    ''' <summary>
    ''' Three Integer settings (regression periods, smoothing periods and offset) come in that
    ''' positional order. The three outputs are ordered lower, mid, upper.
    ''' </summary>
    Function indStandardErrorBands(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lLRPeriods As Integer, ByVal lSmoothingPeriods As Integer, ByVal lOffSet As Integer, ByRef afLower() As Single, ByRef afMid() As Single, ByRef afUpper() As Single) As Boolean
    ''' <summary>
    ''' indLinearRegressionLine has an identical signature, and its output is also named
    ''' afLinRegCurve. Only the member name tells the two calls apart.
    ''' </summary>
    Function indLinearRegressionCurve(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
    Function indLinearRegressionLine(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afLinRegCurve() As Single) As Boolean
    Function indLinearRegressionMovingAverage(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods As Integer, ByRef afLinRegMA() As Single) As Boolean
    ''' <summary>
    ''' Takes a regression period plus two moving-average periods, all Integer and all positional.
    ''' </summary>
    Function indLinearRegressionSlopeHistogram(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByVal lMAPeriods1 As Integer, ByVal lMAPeriods2 As Integer, ByRef afLinRegSlopeHist() As Single) As Boolean
    ''' <summary>
    ''' Mixes types: dMargin and dPriceFactor are Double, lPeriods is Integer, and fCommission is
    ''' Single. Under Option Strict On, a Double passed as the commission needs an explicit
    ''' conversion because that is a narrowing conversion.
    ''' </summary>
    Function indCommoditySelectionIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal dMargin As Double, ByVal dPriceFactor As Double, ByVal lPeriods As Integer, ByVal fCommission As Single, ByRef afCommSelIndex() As Single) As Boolean
    ''' <summary>
    ''' lOffset sits after the period. The high and low results come back in two separate arrays.
    ''' </summary>
    Function indDonchianChannels(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal lOffset As Integer, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
    ''' <summary>
    ''' The standard-deviation setting is an Integer here, not a Single, so fractional values cannot
    ''' be passed.
    ''' </summary>
    Function indInertia(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lRVIPeriods As Integer, ByVal lStdDevs As Integer, ByVal lMovAvgPeriods As Integer, ByRef afInertia() As Single) As Boolean
    Function indMarketFacilitationIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVolume() As Single, ByRef afMarketFacIndex() As Single) As Boolean
    Function indMassIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lMIPeriods As Integer, ByRef afMassIndex() As Single) As Boolean
    Function indMovingAverageAdaptive(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afPrice() As Single, ByVal lFastPeriods As Integer, ByVal lSlowPeriods As Integer, ByVal lEffPeriods As Integer, ByRef afMovAvgAdapt() As Single) As Boolean
    ''' <summary>
    ''' The percentages above and below are separate Single arguments, so the envelope can be
    ''' asymmetric. The high and low inputs and outputs are paired in the same order.
    ''' </summary>
    Function indMovingAverageEnvelope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lMAPeriods As Integer, ByVal lOffset As Integer, ByVal fPctAbove As Single, ByVal fPctBelow As Single, ByRef afEnvHigh() As Single, ByRef afEnvLow() As Single) As Boolean
    ''' <summary>
    ''' Compare indSummation further down, which takes lEndRec and places the period before the data
    ''' array.
    ''' </summary>
    Function indMovingSum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByVal lPeriods As Integer, ByRef afMovingSum() As Single) As Boolean
    ''' <summary>
    ''' The SAR step and the maximum are both Single and positional, so swapping them compiles.
    ''' </summary>
    Function indParabolicSAR(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single, ByRef afParabolicSAR() As Single) As Boolean
    ''' <summary>
    ''' Takes a minimum and a maximum look-back rather than a single period, and returns high, low
    ''' and sum outputs in that order.
    ''' </summary>
    Function indRandomWalk(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lLBMin As Integer, ByVal lLBMax As Integer, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean
    Function indTrueRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTrueRange() As Single) As Boolean
    Function indPriceEnvelopes(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal lPeriods As Integer, ByVal fPercent As Single, ByRef afHighResult() As Single, ByRef afLowResult() As Single) As Boolean
    ''' <summary>
    ''' indTradingRangeToClose adds a close array but keeps the same output name, afTradingRange.
    ''' </summary>
    Function indTradingRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afTradingRange() As Single) As Boolean
    Function indTradingRangeToClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afTradingRange() As Single) As Boolean
    Function indWeightedClose(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afWeightedClose() As Single) As Boolean
    ''' <summary>
    ''' The peak and valley inputs are Integer arrays whose type and names match the outputs of
    ''' indZigZagOld. Five output arrays follow.
    ''' </summary>
    Function indFibonacciRetracements(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer, ByRef afUpperLevel() As Single, ByRef afLowerLevel() As Single, ByRef afThreeEights() As Single, ByRef afFourEights() As Single, ByRef afFiveEights() As Single) As Boolean
    ''' <summary>
    ''' lPeriods comes before the arrays. The outputs are a slope series and a regression series, in
    ''' that order.
    ''' </summary>
    Function indLinearRegressionSlope(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afSLope() As Single, ByRef afLinRegression() As Single) As Boolean
    ''' <summary>
    ''' Places lPeriods ahead of all four input arrays, unlike indAccumDist and indChaikinOsc, which
    ''' take the same four arrays with no period.
    ''' </summary>
    Function indChaikinMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afChaikinMoney() As Single) As Boolean
    ''' <summary>
    ''' From here on, many members name their second argument lEndRec instead of lNumRec. Both are
    ''' Integer, so the compiler cannot catch a count passed where an end record is expected, or the
    ''' reverse.
    ''' </summary>
    Function indChandeMomentumOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afChandeMomentumOscillator() As Single) As Boolean
    ''' <summary>
    ''' Together with indDirectionalIndexPlus, this computes separately one of the directional lines
    ''' that indADX returns in a single call.
    ''' </summary>
    Function indDirectionalIndexMinus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afMinusDI() As Single) As Boolean
    Function indDirectionalIndexPlus(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afPlusDI() As Single) As Boolean
    ''' <summary>
    ''' Takes two periods and writes two outputs: the oscillator and a trigger line.
    ''' </summary>
    Function indForecastOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods1 As Integer, ByVal lPeriods2 As Integer, ByRef afClose() As Single, ByRef afForecastOscillator() As Single, ByRef afTrigger() As Single) As Boolean
    ''' <summary>
    ''' Like indForecastOscillator, this member returns a separate trigger array next to its main
    ''' output.
    ''' </summary>
    Function indKlingerOscillator(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef afKlingerOscillator() As Single, ByRef afTrigger() As Single) As Boolean
    Function indTimeSeriesForecast(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afClose() As Single, ByRef afTimeSeriesForecast() As Single) As Boolean

    ''' <summary>
    ''' Returns a newly returned Single array, and the period comes before the values. indLowestLow
    ''' instead writes into a ByRef output and returns a Boolean.
    ''' </summary>
    Function indMovingMinimum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
    ''' <summary>
    ''' The count parameter is named nNumRec here, not lNumRec. It is still an Integer.
    ''' </summary>
    Function indMACrossOverCount(ByVal lStartRec As Integer, ByVal nNumRec As Integer, ByRef afClose() As Single, ByVal lPeriod As Integer, ByVal lLookBack As Integer, ByRef afMAXOverCountValues() As Single) As Boolean
    ''' <summary>
    ''' Mirrors indMovingMinimum in shape, with the period before the values and a Single array
    ''' returned.
    ''' </summary>
    Function indMovingMaximum(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal lPeriods As Integer, ByRef afValues() As Single) As Single()
    Function indSummation(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afSummation() As Single) As Boolean

    ''' <summary>
    ''' This begins a run of element-wise and cumulative array operations. Each takes lStartRec and
    ''' lEndRec, the input array or arrays, and an output array.
    ''' </summary>
    Function indCumulativeSum(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCumuSum() As Single) As Boolean
    Function indFracPortion(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afFraction() As Single) As Boolean
    ''' <summary>
    ''' The only member in this run whose output is an Integer array. The results therefore cannot
    ''' carry fractional parts.
    ''' </summary>
    Function indInteger(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef anInteger() As Integer) As Boolean
    Function indLog(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLog() As Single) As Boolean
    Function indAbsoluteValue(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afAbsolute() As Single) As Boolean

    Function indExponential(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afExp() As Single) As Boolean
    ''' <summary>
    ''' The exponent is a Double and is passed before the arrays, while the data and the result stay
    ''' Single.
    ''' </summary>
    Function indRaiseToPower(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal dblPow As Double, ByRef afData() As Single, ByRef afResult() As Single) As Boolean
    Function indRoundTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afRound() As Single) As Boolean
    ''' <summary>
    ''' One of the few members in this run that also takes a period.
    ''' </summary>
    Function indMidPoint(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByRef afData() As Single, ByRef afMid() As Single) As Boolean
    Function indNegateTheArray(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afNeg() As Single) As Boolean

    Function indSquareRoot(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSqRoot() As Single) As Boolean
    Function indSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSine() As Single) As Boolean
    Function indCoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSine() As Single) As Boolean
    Function indTan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTan() As Single) As Boolean
    ''' <summary>
    ''' Takes two input arrays and one output. The two inputs share a type, so they are matched only
    ''' by position.
    ''' </summary>
    Function indAddArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afAddition() As Single) As Boolean

    ''' <summary>
    ''' The operand order is positional: afData1 then afData2. For subtraction, division and
    ''' remainder, exchanging the inputs compiles but gives a different result.
    ''' </summary>
    Function indSubtractArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afSubtract() As Single) As Boolean
    Function indMultiplyArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMultiply() As Single) As Boolean
    Function indDivideArrays(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afDivide() As Single) As Boolean
    Function indRemainder(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afMod() As Single) As Boolean
    ''' <summary>
    ''' lPeriods and lType are both Integer and come in that order. No set of accepted lType values
    ''' is declared.
    ''' </summary>
    Function indMode(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer, ByVal lType As Integer, ByRef afData() As Single, ByRef afMode() As Single) As Boolean

    Function indACoSine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afACoSine() As Single) As Boolean
    Function indASine(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afASine() As Single) As Boolean
    Function indATan(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afATan() As Single) As Boolean
    ''' <summary>
    ''' Unlike the other inverse trigonometric members, this one takes two input arrays, and their
    ''' order is positional.
    ''' </summary>
    Function indATan2(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByRef afATan2() As Single) As Boolean
    Function indCoSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afCoSineH() As Single) As Boolean

    Function indSineH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afSineH() As Single) As Boolean
    Function indTanH(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afTanH() As Single) As Boolean
    Function indLog10(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData() As Single, ByRef afLogTen() As Single) As Boolean
    ''' <summary>
    ''' Unlike indVolatilityBreakout, this member takes no open array and adds a Single range value.
    ''' It writes three outputs: upper, lower and range.
    ''' </summary>
    Function indVolatilityBreakoutRange(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afRange() As Single) As Boolean
End Interface
