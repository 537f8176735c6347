Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' Defines the Data/Traits of a TradePlanTemplate
''' </summary>
''' <remarks></remarks>
Partial Public Class CTradePlanTemplate
    Implements ITradePlanTemplate

    '-- Template Member Variables
    Private msTemplateName As String
    Private mnTarget As ITradePlanTemplate.enuTemplateTarget
    Private mnOptionsClass As ITradePlanTemplate.enuOptionsClass

    ''' <summary>
    ''' The flag that determines whether the "Short" Tradeplan is a copy of the
    ''' "Long" Tradeplan.
    ''' </summary>
    Private mbCopyLong As Boolean
    Private moLongPlan As ITradePlan       ' define a long TradePlan
    Private moShortPlan As ITradePlan      ' define a short TradePlan


    ' Description:  Converts an enumerated options class value to a string
    ' Returns:      Options class or Unknown
    Public Shared Function OptionsClassToString(ByVal nOptionClass As ITradePlanTemplate.enuOptionsClass) As String

        Dim sNativeStack As String = String.Empty

        Try

            Select Case nOptionClass

                Case ITradePlanTemplate.enuOptionsClass.enuBullishBearish

                    OptionsClassToString = "Bullish\Bearish"

                Case ITradePlanTemplate.enuOptionsClass.enuNeutral

                    OptionsClassToString = "Neutral"

                Case Else

                    OptionsClassToString = "Unknown"

            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Writes in the order ITradePlanTemplate_FromBinary reads: the short plan only when it is not
    ''' a copy of the long one.
    ''' </summary>
    Private Sub ITradePlanTemplate_ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements ITradePlanTemplate.ToBinary

        oWriter.Write(CShort(mnTarget))
        oWriter.Write(CShort(mnOptionsClass))
        oWriter.Write(CStr(msTemplateName))
        oWriter.Write(mbCopyLong)

        moLongPlan.ToBinary(oWriter)
        If Not mbCopyLong Then
            moShortPlan.ToBinary(oWriter)
        End If

    End Sub

    ''' <summary>
    ''' Reads in a fixed order: Int16 target, Int16 options class, name string, copy-long flag, the
    ''' long plan, then the short plan only if the flag is false. Any writer must use the same
    ''' order, or every later field is misread.
    ''' </summary>
    Private Sub ITradePlanTemplate_FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As System.Collections.SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As System.IO.BinaryReader) Implements ITradePlanTemplate.FromBinary

        mnTarget = CType(oReader.ReadInt16(), ITradePlanTemplate.enuTemplateTarget)
        mnOptionsClass = CType(oReader.ReadInt16(), ITradePlanTemplate.enuOptionsClass)
        msTemplateName = oReader.ReadString()
        mbCopyLong = oReader.ReadBoolean()       ' labeled "Copy Long as Short"

        moLongPlan = New CTradePlan
        moLongPlan.FromBinary(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, sTPExchange, colStops, oOTUtility, oReader)
        moLongPlan.LongSide = True

        '-- Make the two tradeplans identical
        moShortPlan = New CTradePlan
        ' With the copy flag set the stream holds no short plan. The reader is left just past the
        ' long plan, and the short side is built by cloning.
        If mbCopyLong Then
            moShortPlan = moLongPlan.Clone(colStops, oOTUtility)
            ' The clone keeps the long plan's direction, so it is switched to short before
            ' LongSide is cleared.
            moShortPlan.SetDirection(VTBase70.IOrder.enuOrderAction.enuSellShort)
            moShortPlan.LongSide = False

        Else
            moShortPlan.FromBinary(sAccountName, sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, sTPExchange, colStops, oOTUtility, oReader)
        End If

        ' These run after both plans are loaded, so they override whatever the stream held. A
        ' loaded template always closes all positions on completion and starts out not started.
        moLongPlan.CloseAllOnComplete = True
        moShortPlan.CloseAllOnComplete = True
        moLongPlan.Started = False
        moShortPlan.Started = False

    End Sub


    ''' <summary>
    ''' Both plans are cloned independently with the given stops and utility. Even with CopyLong
    ''' set, the short plan is not re-derived from the long one.
    ''' </summary>
    Private Function ITradePlanTemplate_Clone(ByVal colStops As System.Collections.SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate Implements ITradePlanTemplate.Clone

        Dim oTemplate As ITradePlanTemplate

        oTemplate = New CTradePlanTemplate

        oTemplate.Target = mnTarget
        oTemplate.OptionsClass = mnOptionsClass
        ' The name is set before the plans are assigned, so its setter finds no plans to update.
        ' The cloned plans keep their own TradePlanBase.
        oTemplate.TemplateName = msTemplateName
        oTemplate.CopyLong = mbCopyLong

        ' Assumes both plans exist. A template that never had FromBinary or the plan setters
        ' called has Nothing here.
        oTemplate.LongPlan = moLongPlan.Clone(colStops, oOTUtility)
        oTemplate.ShortPlan = moShortPlan.Clone(colStops, oOTUtility)

        ITradePlanTemplate_Clone = oTemplate

    End Function ' Clone

    ''' <summary>
    '''   Compares this instance to a CTradePlanTemplate object
    ''' </summary>
    ''' <param name="oTemplate">Template to be compared</param>
    ''' <returns>0 if equal, non-zero result of comparison if not equal (see Visual Basic documentation)</returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer Implements ITradePlanTemplate.CompareTo

        Dim sNativeStack As String = String.Empty

        Try

            '-- Compare target
            Dim nRetVal As Integer = oTemplate.Target.CompareTo(mnTarget)
            If nRetVal <> 0 Then
                Return nRetVal
            End If

            '-- Compare options class
            nRetVal = oTemplate.OptionsClass.CompareTo(mnOptionsClass)
            If nRetVal <> 0 Then
                Return nRetVal
            End If

            '-- Compare name
            nRetVal = oTemplate.TemplateName.CompareTo(msTemplateName)
            If nRetVal <> 0 Then
                Return nRetVal
            End If

            '-- Compare Copy Long flag
            nRetVal = oTemplate.CopyLong.CompareTo(mbCopyLong)
            If nRetVal <> 0 Then
                Return nRetVal
            End If

            '-- Compare long tradeplan
            nRetVal = oTemplate.LongPlan.CompareTo(moLongPlan, False)
            If nRetVal <> 0 Then
                Return nRetVal
            End If

            '-- Compare short tradeplan
            nRetVal = oTemplate.ShortPlan.CompareTo(moShortPlan, False)
            Return nRetVal

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)

        End Try

    End Function ' CompareTo

    ''' <summary>
    ''' Both plans receive identical account, symbol and period settings, so both must already
    ''' exist.
    ''' </summary>
    Private Sub ITradePlanTemplate_SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase70.enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String) Implements ITradePlanTemplate.SetTradeInfo

        moLongPlan.AccountName = sAccountName
        moLongPlan.InitialQuantity = fInitialQuantity
        moLongPlan.Symbol = sSymbol
        moLongPlan.Country = sCountry
        moLongPlan.Exchange = sExchange
        moLongPlan.SymbolType = nSymbolType
        moLongPlan.Periodicity = nPeriodicity
        moLongPlan.Compression = nCompression
        moLongPlan.TPExchange = sTPExchange

        moShortPlan.AccountName = sAccountName
        moShortPlan.InitialQuantity = fInitialQuantity
        moShortPlan.Symbol = sSymbol
        moShortPlan.Country = sCountry
        moShortPlan.Exchange = sExchange
        moShortPlan.SymbolType = nSymbolType
        moShortPlan.Periodicity = nPeriodicity
        moShortPlan.Compression = nCompression
        moShortPlan.TPExchange = sTPExchange

    End Sub

    ''' <summary>
    ''' PaperBased is set on the caller's object before any check and stays set after return. The
    ''' short plan is checked only if the long plan passes, so nError and sError describe the first
    ''' plan that failed.
    ''' </summary>
    Private Function ITradePlanTemplate_Validate(ByVal oOrderSupport As VTBase70.IOrderSupport, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlanTemplate.Validate

        ' verifies that both the long and short tradeplans exist
        ' in addition, it validates (in both directions) that a complete path
        ' exists in both tradeplans

        oOrderSupport.PaperBased = True
        If moLongPlan Is Nothing Then
            sError = TL("The Long TradePlan is not setup!") & vbCrLf &
                TL("Please setup the Long TradePlan before saving template.")
            Return False
        End If

        If moShortPlan Is Nothing Then
            sError = TL("The Short TradePlan is not setup!") & vbCrLf &
                TL("Please setup the Short TradePlan before saving template.")
            Return False
        End If

        If Not moLongPlan.Validate(oOrderSupport, False, True, nError, sError) Then
            ' The prefix is added only to a non-empty message. A plan that fails without text
            ' returns its own empty or Nothing message unchanged.
            If Not sError Is Nothing Then
                If sError.Length > 0 Then
                    sError = TL("An error was encountered in your Long TradePlan: ") & vbCrLf & sError
                End If
            End If
            Return False
        End If

        If Not moShortPlan.Validate(oOrderSupport, False, True, nError, sError) Then
            If Not sError Is Nothing Then
                If sError.Length > 0 Then
                    sError = TL("An error was encountered in your Short TradePlan: ") & vbCrLf & sError
                End If
            End If
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Validation runs against the base order support object, which the call below marks as paper
    ''' based.
    ''' </summary>
    Private Function ITradePlanTemplate_ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean Implements ITradePlanTemplate.ValidateForStrategies

        ' verifies that both the long and short tradeplans exist
        ' in addition, it validates (in both directions) that a complete path
        ' exists in both tradeplans

        Dim oOrderSupport As IOrderSupport = VTBrokerageUtility70.COrderUtils.GetBaseOrderSupport()

        Return ITradePlanTemplate_Validate(oOrderSupport, nError, sError)

    End Function

    ''' <summary>
    ''' The target for the strategy can be price based, time based or indicator based
    ''' </summary>
    Private Property ITradePlanTemplate_Target() As ITradePlanTemplate.enuTemplateTarget Implements ITradePlanTemplate.Target
        Get
            Return mnTarget
        End Get
        Set(ByVal Value As ITradePlanTemplate.enuTemplateTarget)
            mnTarget = Value
        End Set
    End Property

    ''' <summary>
    ''' Defines the options classification (bullish-bearish or neutral; single or double sided)
    ''' </summary>
    Private Property ITradePlanTemplate_OptionsClass() As ITradePlanTemplate.enuOptionsClass Implements ITradePlanTemplate.OptionsClass
        Get
            Return mnOptionsClass
        End Get
        Set(ByVal Value As ITradePlanTemplate.enuOptionsClass)
            mnOptionsClass = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets Copy Long as Short Flag
    ''' </summary>
    Private Property ITradePlanTemplate_CopyLong() As Boolean Implements ITradePlanTemplate.CopyLong
        Get
            Return mbCopyLong
        End Get
        Set(ByVal Value As Boolean)
            mbCopyLong = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the template name
    ''' </summary>
    ''' <remarks></remarks>
    Private Property ITradePlanTemplate_TemplateName() As String Implements ITradePlanTemplate.TemplateName
        Get
            Return msTemplateName
        End Get

        Set(ByVal Value As String)
            ' Only plans already present get the name as their TradePlanBase. Plans assigned later
            ' through LongPlan or ShortPlan are not updated.
            msTemplateName = Value
            If Not moLongPlan Is Nothing Then moLongPlan.TradePlanBase = msTemplateName
            If Not moShortPlan Is Nothing Then moShortPlan.TradePlanBase = msTemplateName
        End Set
    End Property

    Private Property ITradePlanTemplate_LongPlan() As ITradePlan Implements ITradePlanTemplate.LongPlan
        Get
            ' Returns the stored reference, not a copy, so changes made by the caller affect this
            ' template.
            Return moLongPlan
        End Get
        Set(ByVal oValue As ITradePlan)
            moLongPlan = oValue
        End Set
    End Property

    Private Property ITradePlanTemplate_ShortPlan() As ITradePlan Implements ITradePlanTemplate.ShortPlan
        Get
            Return moShortPlan
        End Get
        Set(ByVal oValue As ITradePlan)
            moShortPlan = oValue
        End Set
    End Property

End Class
