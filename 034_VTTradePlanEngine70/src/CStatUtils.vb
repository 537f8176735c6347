' Three Friend classes hold option-finder data for the trade plan engine. COptionFinderResult is a
' property bag that callers fill with one plan's template, positions and computed gain, risk and
' reward figures; it computes nothing itself. COptionFinderSettings reads its persisted options
' from the OptionFinderSettings section of an INI table located through CDBUtils, tracks unsaved
' edits in a dirty flag and writes them back in Save. Load must run before the properties hold
' stored values. COrderClassInfo stores one order-class entry and exposes it only through the
' IOrderClassInfo interface.
Imports VTBase70.IStrategy
Imports VTBase70.IStat
Imports VTBase70


''' <summary>
''' Holds the outcome for one candidate plan. Every property is a plain get/set with no validation
''' or cross-field checks, so keeping GainDollar consistent with GainPercent, or RiskDollar with
''' RiskPercent, is up to whoever fills it.
''' </summary>
Friend Class COptionFinderResult


    ''' <summary>
    ''' Set by the caller; the result keeps that reference rather than a copy.
    ''' </summary>
    Private moTemplate As ITradePlanTemplate
    ''' <summary>
    ''' Created with the instance, so Positions never returns Nothing; callers add positions to this
    ''' same list through the read-only property.
    ''' </summary>
    Private mlistPositions As New List(Of CPositionInfo)
    ''' <summary>
    ''' Stays Nothing until TargetPoints is assigned. The setter stores the caller's array
    ''' reference, so later changes to that array show through here.
    ''' </summary>
    Private maoTargetPoints As PointF()

    ''' <summary>
    ''' IsLongBias and LongPlan are stored independently; nothing here keeps them in agreement.
    ''' </summary>
    Private mbLongBias As Boolean
    Private mbLongPlan As Boolean
    Private mdMargin As Double
    Private mdValueAtEntry As Double
    Private mdGainDollar As Double
    Private mdGainPercent As Double
    Private mdRiskDollar As Double
    Private mdRiskPercent As Double
    Private mdRewardRisk As Double
    Private mnDailyRecord As Integer
    Private mnCurrentRec As Integer
    Private mfProfitLevel As Single
    Private mfLossLevel As Single


    Friend Property Template() As ITradePlanTemplate
        Get
            Template = moTemplate
        End Get
        Set(ByVal oTemplate As ITradePlanTemplate)
            moTemplate = oTemplate
        End Set
    End Property


    Friend Property IsLongBias() As Boolean
        Get
            IsLongBias = mbLongBias
        End Get
        Set(ByVal bValue As Boolean)
            mbLongBias = bValue
        End Set
    End Property

    Friend Property LongPlan() As Boolean
        Get
            LongPlan = mbLongPlan
        End Get
        Set(ByVal bValue As Boolean)
            mbLongPlan = bValue
        End Set
    End Property

    Friend Property Margin() As Double
        Get
            Margin = mdMargin
        End Get
        Set(ByVal dbl As Double)
            mdMargin = dbl
        End Set
    End Property

    Friend Property ValueAtEntry() As Double
        Get
            Return mdValueAtEntry
        End Get
        Set(ByVal dblValueAtEntry As Double)
            mdValueAtEntry = dblValueAtEntry
        End Set
    End Property

    Friend Property GainDollar() As Double
        Get
            Return mdGainDollar
        End Get
        Set(ByVal dblGainDollar As Double)
            mdGainDollar = dblGainDollar
        End Set
    End Property

    Friend Property GainPercent() As Double
        Get
            Return mdGainPercent
        End Get
        Set(ByVal dblGainPercent As Double)
            mdGainPercent = dblGainPercent
        End Set
    End Property

    Friend Property RiskDollar() As Double
        Get
            Return mdRiskDollar
        End Get
        Set(ByVal dblRiskDollar As Double)
            mdRiskDollar = dblRiskDollar
        End Set
    End Property

    Friend Property RiskPercent() As Double
        Get
            Return mdRiskPercent
        End Get
        Set(ByVal dblRiskPercent As Double)
            mdRiskPercent = dblRiskPercent
        End Set
    End Property

    Friend Property RewardRisk() As Double
        Get
            Return mdRewardRisk
        End Get
        Set(ByVal dblRewardRisk As Double)
            mdRewardRisk = dblRewardRisk
        End Set
    End Property

    Friend Property DailyRecord() As Integer
        Get
            Return mnDailyRecord
        End Get
        Set(ByVal nDailyRecord As Integer)
            mnDailyRecord = nDailyRecord
        End Set
    End Property

    Friend Property CurrentRec() As Integer
        Get
            Return mnCurrentRec
        End Get
        Set(ByVal nCurrentRec As Integer)
            mnCurrentRec = nCurrentRec
        End Set
    End Property

    Friend Property ProfitLevel() As Single
        Get
            Return mfProfitLevel
        End Get
        Set(ByVal fProfitLevel As Single)
            mfProfitLevel = fProfitLevel
        End Set
    End Property

    Friend Property LossLevel() As Single
        Get
            Return mfLossLevel
        End Get
        Set(ByVal fLossLevel As Single)
            mfLossLevel = fLossLevel
        End Set
    End Property

    Friend Property TargetPoints() As PointF()
        Get
            Return maoTargetPoints
        End Get
        Set(ByVal aoTargetPoints As PointF())
            maoTargetPoints = aoTargetPoints
        End Set
    End Property

    ''' <summary>
    ''' Only the reference is read-only. The list contents can be changed freely and are shared with
    ''' every caller.
    ''' </summary>
    Friend ReadOnly Property Positions() As List(Of CPositionInfo)
        Get
            Return mlistPositions
        End Get
    End Property

End Class


''' <summary>
''' Settings object with a dirty flag. Persisted setters mark it changed only when the new value
''' differs, and Load and Save both clear it, so Dirty means edits since the last Load or Save.
''' </summary>
Friend Class COptionFinderSettings
    Private Const SECTION_SETTINGS As String = "OptionFinderSettings"

    ''' <summary>
    ''' The profit target, the time target and the percent unit are constants exposed through
    ''' read-only properties, so they are neither loaded nor saved.
    ''' </summary>
    Private Const DEFAULT_PROFIT_TARGET As Single = 2.0
    Private Const DEFAULT_TIME_TARGET As Short = 5
    ''' <summary>
    ''' The percent unit is the fixed profit unit here and also the default LossUnit in Load.
    ''' </summary>
    Private Const DEFAULT_PROFIT_UNIT As VTBase70.IOrder.enuOffsetUnit = IOrder.enuOffsetUnit.enuOffsetUnitPercent

    ''' <summary>
    ''' Loaded and saved as an Integer and cast back in Load. A stored number outside the
    ''' enumeration still casts without error, because VB enum conversion does not range-check.
    ''' </summary>
    Private mnLossUnit As VTBase70.IOrder.enuOffsetUnit
    ''' <summary>
    ''' Never loaded or saved, and its setter leaves the dirty flag alone, so it starts at the
    ''' enumeration's default on every new instance.
    ''' </summary>
    Private mnLossDirection As VTBase70.IOrder.enuOffsetDirection


    Private mbApplyFilters As Boolean
    Private mbRunAllPlans As Boolean

    Private mbAllowCrossATM As Boolean
    Private mbAllowExpiration As Boolean
    Private mbRiskFixedLoss As Boolean

    Private mdMarginMin As Double
    Private mdMarginMax As Double
    Private mdLossAmount As Double
    ''' <summary>
    ''' Working copy of LossAmount. Load sets it equal to LossAmount, it is not persisted, and its
    ''' setter does not mark the settings dirty.
    ''' </summary>
    Private mdAdjustedLossAmount As Double
    Private mfPriceMin As Single
    Private mfPriceMax As Single
    Private mfCommissions As Single
    Private mfVolumeMin As Single
    Private mfVolumeMax As Single
    Private mfBASpreadMin As Single
    Private mfBASpreadMax As Single
    Private mfIVMin As Single
    Private mfIVMax As Single

    Private mnStrikeMinOffset As Integer
    Private mnStrikeMaxOffset As Integer
    Private mnExpMinOffset As Integer
    Private mnExpMaxOffset As Integer

    ''' <summary>
    ''' Runtime-only like AdjustedLossAmount: it is not loaded or saved, so it is 0 until assigned.
    ''' </summary>
    Private mfIVMultiplier As Single


    Private mbDirty As Boolean

    ''' <summary>
    ''' Opens the INI store, reads each persisted key with its fallback default, then disposes the
    ''' store. Afterwards AdjustedLossAmount is reset to LossAmount and Dirty is cleared, which
    ''' discards any earlier unsaved edits.
    ''' </summary>
    Friend Sub Load()
        ' The store is located by the brokerage database path and INI table name from CDBUtils.
        ' Save opens it the same way, so both methods read and write the same section.
        Dim oIni As New VTUtility70.CIni(VTBrokerageUtility70.CDBUtils.BrokerageDBPath(), VTBrokerageUtility70.CDBUtils.INITableName())

        ' When their keys are absent, ApplyFilters and RiskFixedLoss default to True and
        ' RunAllPlans, AllowCrossATM and AllowExpiration default to False.
        mbApplyFilters = oIni.LoadData(SECTION_SETTINGS, "ApplyFilters", True)
        mbRunAllPlans = oIni.LoadData(SECTION_SETTINGS, "RunAllPlans", False)

        mbAllowCrossATM = oIni.LoadData(SECTION_SETTINGS, "AllowCrossATM", False)
        mbAllowExpiration = oIni.LoadData(SECTION_SETTINGS, "AllowExpiration", False)
        mbRiskFixedLoss = oIni.LoadData(SECTION_SETTINGS, "RiskFixedLoss", True)

        mdMarginMin = oIni.LoadData(SECTION_SETTINGS, "MarginMin", 100.0)
        ' The Max defaults, and the BASpread and IV Min defaults, use the type's extreme values,
        ' so with nothing stored any finite value passes that bound. For example, IVMin defaults
        ' to Single.MinValue and IVMax to Single.MaxValue. MarginMin, PriceMin and VolumeMin
        ' instead default to 100.0, 0.25 and 100.0.
        mdMarginMax = oIni.LoadData(SECTION_SETTINGS, "MarginMax", Double.MaxValue)
        mfPriceMin = oIni.LoadData(SECTION_SETTINGS, "PriceMin", 0.25F)
        mfPriceMax = oIni.LoadData(SECTION_SETTINGS, "PriceMax", Single.MaxValue)
        mfVolumeMin = oIni.LoadData(SECTION_SETTINGS, "VolumeMin", 100.0F)
        mfVolumeMax = oIni.LoadData(SECTION_SETTINGS, "VolumeMax", Single.MaxValue)
        mfBASpreadMin = oIni.LoadData(SECTION_SETTINGS, "BASpreadMin", Single.MinValue)
        mfBASpreadMax = oIni.LoadData(SECTION_SETTINGS, "BASpreadMax", Single.MaxValue)
        mfIVMin = oIni.LoadData(SECTION_SETTINGS, "IVMin", Single.MinValue)
        mfIVMax = oIni.LoadData(SECTION_SETTINGS, "IVMax", Single.MaxValue)

        mfCommissions = oIni.LoadData(SECTION_SETTINGS, "Commissions", 1.0F)

        ' Commissions default to 1.0 and LossAmount to 2.0, measured in LossUnit, which defaults
        ' to the percent unit.
        mdLossAmount = oIni.LoadData(SECTION_SETTINGS, "LossAmount", 2.0)
        ' The default is passed as an Integer to match the Integer that Save writes, and the
        ' result is cast back to the enumeration.
        mnLossUnit = CType(oIni.LoadData(SECTION_SETTINGS, "LossUnit", CInt(IOrder.enuOffsetUnit.enuOffsetUnitPercent)), IOrder.enuOffsetUnit)

        ' All four strike and expiration offsets default to 3 when no value is stored.
        mnStrikeMinOffset = oIni.LoadData(SECTION_SETTINGS, "StrikeMinOffset", 3)
        mnStrikeMaxOffset = oIni.LoadData(SECTION_SETTINGS, "StrikeMaxOffset", 3)
        mnExpMinOffset = oIni.LoadData(SECTION_SETTINGS, "ExpMinOffset", 3)
        mnExpMaxOffset = oIni.LoadData(SECTION_SETTINGS, "ExpMaxOffset", 3)

        ' Disposed only after every key has been read; nothing reads from oIni after this point.
        oIni.Dispose()

        ' Runs after LossAmount is read, so the adjusted value starts from the stored amount. For
        ' example, a stored 2.0 gives an AdjustedLossAmount of 2.0.
        mdAdjustedLossAmount = mdLossAmount

        mbDirty = False
    End Sub

    ''' <summary>
    ''' Writes every key that Load reads, in the same order, then clears Dirty. AdjustedLossAmount,
    ''' IVMultiplier and LossDirection are not written. It saves whether or not Dirty is set.
    ''' </summary>
    Friend Sub Save()
        Dim oIni As New VTUtility70.CIni(VTBrokerageUtility70.CDBUtils.BrokerageDBPath(), VTBrokerageUtility70.CDBUtils.INITableName())

        oIni.SaveData(SECTION_SETTINGS, "ApplyFilters", mbApplyFilters)
        oIni.SaveData(SECTION_SETTINGS, "RunAllPlans", mbRunAllPlans)

        oIni.SaveData(SECTION_SETTINGS, "AllowCrossATM", mbAllowCrossATM)
        oIni.SaveData(SECTION_SETTINGS, "AllowExpiration", mbAllowExpiration)
        oIni.SaveData(SECTION_SETTINGS, "RiskFixedLoss", mbRiskFixedLoss)

        oIni.SaveData(SECTION_SETTINGS, "MarginMin", mdMarginMin)
        oIni.SaveData(SECTION_SETTINGS, "MarginMax", mdMarginMax)
        oIni.SaveData(SECTION_SETTINGS, "PriceMin", mfPriceMin)
        oIni.SaveData(SECTION_SETTINGS, "PriceMax", mfPriceMax)
        oIni.SaveData(SECTION_SETTINGS, "VolumeMin", mfVolumeMin)
        oIni.SaveData(SECTION_SETTINGS, "VolumeMax", mfVolumeMax)
        oIni.SaveData(SECTION_SETTINGS, "BASpreadMin", mfBASpreadMin)
        oIni.SaveData(SECTION_SETTINGS, "BASpreadMax", mfBASpreadMax)
        oIni.SaveData(SECTION_SETTINGS, "IVMin", mfIVMin)
        oIni.SaveData(SECTION_SETTINGS, "IVMax", mfIVMax)

        oIni.SaveData(SECTION_SETTINGS, "Commissions", mfCommissions)

        oIni.SaveData(SECTION_SETTINGS, "LossAmount", mdLossAmount)
        ' Written as an Integer so that Load can read it back with an Integer default and cast it
        ' to the enumeration.
        oIni.SaveData(SECTION_SETTINGS, "LossUnit", CInt(mnLossUnit))

        oIni.SaveData(SECTION_SETTINGS, "StrikeMinOffset", mnStrikeMinOffset)
        oIni.SaveData(SECTION_SETTINGS, "StrikeMaxOffset", mnStrikeMaxOffset)
        oIni.SaveData(SECTION_SETTINGS, "ExpMinOffset", mnExpMinOffset)
        oIni.SaveData(SECTION_SETTINGS, "ExpMaxOffset", mnExpMaxOffset)

        oIni.Dispose()

        mbDirty = False
    End Sub


    Friend Property ApplyFilters() As Boolean
        Get
            Return mbApplyFilters
        End Get
        Set(ByVal bApplyFilters As Boolean)
            ' Xor is True only when the old and new values differ, and Or keeps an earlier True.
            ' Setting the same value therefore never clears a pending change.
            mbDirty = (mbDirty Or (mbApplyFilters Xor bApplyFilters))
            mbApplyFilters = bApplyFilters
        End Set
    End Property

    Friend Property RunAllPlans() As Boolean
        Get
            Return mbRunAllPlans
        End Get
        Set(ByVal bApplyFilters As Boolean)
            mbDirty = (mbDirty Or (mbRunAllPlans Xor bApplyFilters))
            mbRunAllPlans = bApplyFilters
        End Set
    End Property

    Friend Property AllowCrossATM() As Boolean
        Get
            Return mbAllowCrossATM
        End Get
        Set(ByVal bAllowCrossATM As Boolean)
            mbDirty = (mbDirty Or (mbAllowCrossATM Xor bAllowCrossATM))
            mbAllowCrossATM = bAllowCrossATM
        End Set
    End Property

    Friend Property AllowExpiration() As Boolean
        Get
            Return mbAllowExpiration
        End Get
        Set(ByVal bAllowExpiration As Boolean)
            mbDirty = (mbDirty Or (mbAllowExpiration Xor bAllowExpiration))
            mbAllowExpiration = bAllowExpiration
        End Set
    End Property

    Friend Property RiskFixedLoss() As Boolean
        Get
            Return mbRiskFixedLoss
        End Get
        Set(ByVal bRiskFixedLoss As Boolean)
            mbDirty = (mbDirty Or (mbRiskFixedLoss Xor bRiskFixedLoss))
            mbRiskFixedLoss = bRiskFixedLoss
        End Set
    End Property

    Friend Property MarginMin() As Double
        Get
            Return mdMarginMin
        End Get
        Set(ByVal dblMarginMin As Double)
            ' CompareTo, rather than =, decides whether the value changed. Unlike =, CompareTo
            ' treats NaN as equal to NaN, so assigning NaN over a stored NaN does not mark the
            ' settings dirty, while changing 100.0 to 150.0 does.
            mbDirty = (mbDirty Or (mdMarginMin.CompareTo(dblMarginMin) <> 0))
            mdMarginMin = dblMarginMin
        End Set
    End Property

    Friend Property MarginMax() As Double
        Get
            Return mdMarginMax
        End Get
        Set(ByVal dblMarginMax As Double)
            mbDirty = (mbDirty Or (mdMarginMax.CompareTo(dblMarginMax) <> 0))
            mdMarginMax = dblMarginMax
        End Set
    End Property

    Friend Property PriceMin() As Single
        Get
            Return mfPriceMin
        End Get
        Set(ByVal fPriceMin As Single)
            mbDirty = (mbDirty Or (mfPriceMin.CompareTo(fPriceMin) <> 0))
            mfPriceMin = fPriceMin
        End Set
    End Property

    Friend Property PriceMax() As Single
        Get
            Return mfPriceMax
        End Get
        Set(ByVal fPriceMax As Single)
            mbDirty = (mbDirty Or (mfPriceMax.CompareTo(fPriceMax) <> 0))
            mfPriceMax = fPriceMax
        End Set
    End Property

    Friend Property VolumeMin() As Single
        Get
            Return mfVolumeMin
        End Get
        Set(ByVal fVolumeMin As Single)
            mbDirty = (mbDirty Or (mfVolumeMin.CompareTo(fVolumeMin) <> 0))
            mfVolumeMin = fVolumeMin
        End Set
    End Property

    Friend Property VolumeMax() As Single
        Get
            Return mfVolumeMax
        End Get
        Set(ByVal fVolumeMax As Single)
            mbDirty = (mbDirty Or (mfVolumeMax.CompareTo(fVolumeMax) <> 0))
            mfVolumeMax = fVolumeMax
        End Set
    End Property

    Friend Property BidAskSpreadMin() As Single
        Get
            Return mfBASpreadMin

        End Get
        Set(ByVal value As Single)
            mbDirty = (mbDirty Or (mfBASpreadMin.CompareTo(value) <> 0))
            mfBASpreadMin = value
        End Set
    End Property

    Friend Property BidAskSpreadMax() As Single
        Get
            Return mfBASpreadMax

        End Get
        Set(ByVal value As Single)
            mbDirty = (mbDirty Or (mfBASpreadMax.CompareTo(value) <> 0))
            mfBASpreadMax = value
        End Set
    End Property

    Friend Property IVMin() As Single
        Get
            Return mfIVMin
        End Get
        Set(ByVal value As Single)
            mbDirty = (mbDirty Or (mfIVMin.CompareTo(value) <> 0))
            mfIVMin = value
        End Set
    End Property

    Friend Property IVMax() As Single
        Get
            Return mfIVMax
        End Get
        Set(ByVal value As Single)
            mbDirty = (mbDirty Or (mfIVMax.CompareTo(value) <> 0))
            mfIVMax = value
        End Set
    End Property


    Friend Property Commissions() As Single
        Get
            Return mfCommissions
        End Get
        Set(ByVal fCommissions As Single)
            mbDirty = (mbDirty Or (mfCommissions.CompareTo(fCommissions) <> 0))
            mfCommissions = fCommissions
        End Set
    End Property

    ''' <summary>
    ''' Always the constant 2.0, read together with PriceTargetUnit, which is fixed to the percent
    ''' unit. There is no setter.
    ''' </summary>
    Friend ReadOnly Property PriceTargetAmount() As Single
        Get
            Return DEFAULT_PROFIT_TARGET
        End Get
    End Property


    ''' <summary>
    ''' The constant 5 from a Short constant, widened to Integer; it cannot be configured.
    ''' </summary>
    Friend ReadOnly Property TimeTarget() As Integer
        Get
            Return DEFAULT_TIME_TARGET
        End Get
    End Property

    Friend Property LossAmount() As Double
        Get
            Return mdLossAmount
        End Get
        Set(ByVal dblLossAmount As Double)
            mbDirty = (mbDirty Or (mdLossAmount.CompareTo(dblLossAmount) <> 0))
            mdLossAmount = dblLossAmount
        End Set
    End Property

    ''' <summary>
    ''' The setter skips the dirty flag because this value is never saved, and Load overwrites it
    ''' with LossAmount.
    ''' </summary>
    Friend Property AdjustedLossAmount() As Double
        Get
            Return mdAdjustedLossAmount
        End Get
        Set(ByVal dblAdjustedLossAmount As Double)
            mdAdjustedLossAmount = dblAdjustedLossAmount
        End Set
    End Property

    Friend Property IVMultiplier() As Single
        Get
            Return mfIVMultiplier
        End Get
        Set(ByVal value As Single)
            mfIVMultiplier = value
        End Set
    End Property

    Friend ReadOnly Property PriceTargetUnit() As VTBase70.IOrder.enuOffsetUnit
        Get
            Return DEFAULT_PROFIT_UNIT
        End Get
    End Property

    ''' <summary>
    ''' Returns the same percent constant as PriceTargetUnit, so the two units can never differ.
    ''' </summary>
    Friend ReadOnly Property PriceWidthUnit() As VTBase70.IOrder.enuOffsetUnit
        Get
            Return DEFAULT_PROFIT_UNIT
        End Get
    End Property

    Friend Property LossUnit() As VTBase70.IOrder.enuOffsetUnit
        Get
            Return mnLossUnit
        End Get
        Set(ByVal nLossUnit As VTBase70.IOrder.enuOffsetUnit)
            ' Enumeration values compare with <>, so any change of unit marks the settings dirty.
            mbDirty = (mbDirty Or (mnLossUnit <> nLossUnit))
            mnLossUnit = nLossUnit
        End Set
    End Property

    Friend Property LossDirection() As VTBase70.IOrder.enuOffsetDirection
        Get
            Return mnLossDirection
        End Get
        Set(ByVal nLossDirection As VTBase70.IOrder.enuOffsetDirection)
            mnLossDirection = nLossDirection
        End Set
    End Property

    ''' <summary>
    ''' The four offset setters detect a change with a plain integer &lt;&gt;, and Load defaults
    ''' each of them to 3.
    ''' </summary>
    Friend Property StrikeMinOffset() As Integer
        Get
            Return mnStrikeMinOffset
        End Get
        Set(ByVal nStrikeOffset As Integer)
            mbDirty = (mbDirty Or (mnStrikeMinOffset <> nStrikeOffset))
            mnStrikeMinOffset = nStrikeOffset
        End Set
    End Property

    Friend Property StrikeMaxOffset() As Integer
        Get
            Return mnStrikeMaxOffset
        End Get
        Set(ByVal nStrikeOffset As Integer)
            mbDirty = (mbDirty Or (mnStrikeMaxOffset <> nStrikeOffset))
            mnStrikeMaxOffset = nStrikeOffset
        End Set
    End Property

    Friend Property ExpMinOffset() As Integer
        Get
            Return mnExpMinOffset
        End Get
        Set(ByVal nExpirationOffset As Integer)
            mbDirty = (mbDirty Or (mnExpMinOffset <> nExpirationOffset))
            mnExpMinOffset = nExpirationOffset
        End Set
    End Property

    Friend Property ExpMaxOffset() As Integer
        Get
            Return mnExpMaxOffset
        End Get
        Set(ByVal nExpirationOffset As Integer)
            mbDirty = (mbDirty Or (mnExpMaxOffset <> nExpirationOffset))
            mnExpMaxOffset = nExpirationOffset
        End Set
    End Property

    ''' <summary>
    ''' True only after a persisted setter has changed a value since the last Load or Save.
    ''' AdjustedLossAmount, IVMultiplier and LossDirection never set it, and a fresh instance
    ''' reports False before Load.
    ''' </summary>
    Friend ReadOnly Property Dirty() As Boolean
        Get
            Return mbDirty

        End Get
    End Property

End Class


#Region "COrderClassInfo"
''' <summary>
''' Stores one order-class entry for IOrderClassInfo. Every member is a Private explicit interface
''' implementation, so outside this class the values can be read or written only through an
''' IOrderClassInfo reference, not through a COrderClassInfo variable.
''' </summary>
Friend Class COrderClassInfo
    Implements VTBase70.IOrderClassInfo

    Private mnLegID As Integer

    Private mnOrderClass As VTBase70.IOrder.enuOrderClass
    ''' <summary>
    ''' Holds the caller's IOption reference and is Nothing until set. The class does not check it
    ''' against OptionExpiration, OptionITM or OptionOffsetAmount.
    ''' </summary>
    Private moOptionContract As VTBase70.IOption
    Private mbOptionITM As Boolean
    Private mnOptionExpiration As Integer
    Private mfOptionOffsetAmount As Single
    Private mfQuantityPercent As Single
    Private mbLong As Boolean
    Private mbLeg As Boolean

    ''' <summary>
    ''' Plain storage with no validation. A new instance reports LegID 0, QuantityPercent 0, and
    ''' IsLong and IsLeg False until they are set.
    ''' </summary>
    Private Property IOrderClassInfo_LegID() As Integer Implements IOrderClassInfo.LegID
        Get
            Return mnLegID
        End Get
        Set(ByVal Value As Integer)
            mnLegID = Value
        End Set
    End Property

    Private Property IOrderClassInfo_OrderClass() As IOrder.enuOrderClass Implements IOrderClassInfo.OrderClass
        Get
            Return mnOrderClass
        End Get
        Set(ByVal nValue As IOrder.enuOrderClass)
            mnOrderClass = nValue
        End Set
    End Property


    Private Property IOrderClassInfo_OptionExpiration() As Integer Implements IOrderClassInfo.OptionExpiration
        Get
            Return mnOptionExpiration
        End Get
        Set(ByVal nValue As Integer)
            mnOptionExpiration = nValue
        End Set
    End Property

    Private Property IOrderClassInfo_OptionITM() As Boolean Implements IOrderClassInfo.OptionITM
        Get
            Return mbOptionITM
        End Get
        Set(ByVal bValue As Boolean)
            mbOptionITM = bValue
        End Set
    End Property

    Private Property IOrderClassInfo_OptionOffsetAmount() As Single Implements IOrderClassInfo.OptionOffsetAmount
        Get
            Return mfOptionOffsetAmount
        End Get
        Set(ByVal fValue As Single)
            mfOptionOffsetAmount = fValue
        End Set
    End Property
    Private Property IOrderClassInfo_OptionContract() As IOption Implements IOrderClassInfo.OptionContract
        Get
            Return moOptionContract
        End Get
        Set(ByVal oValue As IOption)
            moOptionContract = oValue
        End Set
    End Property

    Private Property IOrderClassInfo_QuantityPercent() As Single Implements IOrderClassInfo.QuantityPercent
        Get
            Return mfQuantityPercent
        End Get
        Set(ByVal fValue As Single)
            mfQuantityPercent = fValue
        End Set
    End Property

    ''' <summary>
    ''' IsLong and IsLeg are independent flags, and the class does not relate either one to
    ''' OrderClass.
    ''' </summary>
    Private Property IOrderClassInfo_IsLong() As Boolean Implements IOrderClassInfo.IsLong
        Get
            Return mbLong
        End Get
        Set(ByVal bValue As Boolean)
            mbLong = bValue
        End Set
    End Property

    Private Property IOrderClassInfo_IsLeg() As Boolean Implements IOrderClassInfo.IsLeg
        Get
            Return mbLeg
        End Get
        Set(ByVal bValue As Boolean)
            mbLeg = bValue
        End Set
    End Property


End Class

#End Region
