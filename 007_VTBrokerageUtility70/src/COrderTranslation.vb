' Translates a broker's paper order type and time in force into the order type and time in force
' that broker uses. AddTranslation stores each pair under a string key built by Key,
' GetTranslation builds the same key to read it back, and ResetTranslations empties the table. In
' each of these three methods, an exception that passes modOTError.FilterNativeException is logged
' through modOTError.LogError with the native stack appended instead of being raised to the
' caller.
Imports VTBase70

Public Class COrderTranslation
    ''' <summary>
    ''' Creates the empty translation list.
    ''' </summary>
    Public Sub New()
        mcolOrderTranslations = New SortedList
    End Sub

    Public Sub AddTranslation(ByVal sBroker As String, ByVal nPaperOrderType As IOrder.enuOrderType, ByVal nPaperTIF As IOrder.enuTimeInForce, _
                              ByVal nBrokerOrderType As IOrder.enuOrderType, ByVal nBrokerTIF As IOrder.enuTimeInForce)
        Dim sFuncName As String = "AddTranslation"
        Dim sStack As String = String.Empty
        Try

            Dim sKey As String = Key(sBroker, nPaperOrderType, nPaperTIF)

            ' The first translation stored for a key is kept: a later call with the same broker,
            ' type and TIF is ignored, so ResetTranslations must run before a mapping can be
            ' changed.
            If mcolOrderTranslations.Contains(sKey) = False Then
                mcolOrderTranslations.Add(sKey, New TypeBrokerOrder() With {.nBrokerOrderType = nBrokerOrderType, .nBrokerTIF = nBrokerTIF})
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try

    End Sub

    Public Sub GetTranslation(ByVal sBroker As String, ByVal nPaperOrderType As IOrder.enuOrderType, ByVal nPaperTIF As IOrder.enuTimeInForce, _
                                      ByRef nBrokerOrderType As IOrder.enuOrderType, ByRef nBrokerTIF As IOrder.enuTimeInForce)
        Dim sFuncName As String = "GetTranslation"
        Dim sStack As String = String.Empty
        Try

            Dim sKey As String = Key(sBroker, nPaperOrderType, nPaperTIF)
            Dim Translation As TypeBrokerOrder

            ' When no translation exists, the ByRef outputs are left as the caller passed them, so
            ' callers should preset them to a fallback.
            If mcolOrderTranslations.Contains(sKey) = True Then
                Translation = CType(mcolOrderTranslations(sKey), TypeBrokerOrder)
                nBrokerOrderType = Translation.nBrokerOrderType
                nBrokerTIF = Translation.nBrokerTIF
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try

    End Sub

    Public Sub ResetTranslations()
        Dim sFuncName As String = "ResetTranslations"
        Dim sStack As String = String.Empty
        Try

            mcolOrderTranslations.Clear()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStack, False)
        End Try

    End Sub

    Friend Function Key(ByVal sBroker As String, ByVal nPaperOrderType As IOrder.enuOrderType, ByVal nPaperTIF As IOrder.enuTimeInForce) As String
        ' The broker name and the two enum names are joined with hyphens; AddTranslation and
        ' GetTranslation both build keys here, so both produce the same text for the same inputs.
        Return sBroker & "-" & nPaperOrderType.ToString & "-" & nPaperTIF.ToString
    End Function

#Region "Private Data "

    Private mcolOrderTranslations As SortedList

    ''' <summary>
    ''' Each stored value is one of these structures, boxed into the SortedList and unboxed by CType
    ''' when read.
    ''' </summary>
    Private Structure TypeBrokerOrder
        Friend nBrokerOrderType As IOrder.enuOrderType
        Friend nBrokerTIF As IOrder.enuTimeInForce
    End Structure
#End Region

End Class
