' Holds this library's shared constants, including INI section and item names, order route names,
' condition labels and option limits. It also holds the global security object and the template
' list. The public error routines wrap modOTError: each one catches only exceptions accepted by
' FilterNativeException and logs them with native exception detail, and other exceptions propagate
' to the caller. CompareDoubles and CompareDoubleToSingle give tolerant or precision-matched price
' comparisons.
Option Strict Off
Option Explicit On


Imports VTBase70
Imports VTBrokerageUtility70
Imports VTUtility70

Imports VTProcess70
Imports VTBrokerageUI70
Imports VTReportingEngine70

Imports VTBase70.VTCOMUtility70

Public Module modTradePlanEngine

    Friend Const INI_SECTION_TP_SETTINGS As String = "Trade Plan Settings"
    Friend Const INI_ITEM_DEFAULT_QUANTITY As String = "Default Quantity"
    Friend Const INI_ITEM_ALLOCATION As String = "Quantity Allocation"
    Friend Const INI_ITEM_USE_SIGNAL_PLAN As String = "Use Signal Plan"

    Friend Const INI_SECTION_TEMPLATES As String = "Trade Plan Templates"
    Friend Const INI_ITEM_SHOW_TEMPLATES As String = "Show Templates"
    Friend Const INI_ITEM_TEMPLATE_SHOW As String = "TemplateShow_"

    ''' <summary>
    ''' OrderDetailsFromBinary2010PR3L replaces a stored DALRIZA_ROUTE with DEFAULT_ROUTE.
    ''' </summary>
    Friend Const DALRIZA_ROUTE As String = "Dalriza"
    Friend Const DEFAULT_ROUTE As String = "Default"

    Friend Const NO_CONDITION As String = "No Condition"
    Friend Const VBA_CONDITION As String = "OmniScript"
    Friend Const VBA_EDIT_PLAN As String = "VBA_EDIT_PLAN"

    Friend Const MAX_OPTION_EXPIRATION As Short = 10
    Friend Const MAX_OPTION_STRIKE As Short = 10
    Friend Const OPTION_UNIT_SIZE As Short = 100

    ''' <summary>
    ''' ReInitSecurity replaces this object only when it has already been created.
    ''' </summary>
    Public goSecurity As CSecurity
    ''' <summary>
    ''' Keys are unique and kept in order by the default string comparer, and adding a duplicate key
    ''' throws.
    ''' </summary>
    Public gcolTemplates As SortedList(Of String, ITradePlanTemplate)

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)

        Dim sExceptionInfo As String = String.Empty

        Try

            ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
            ' refers to the current exception. sExceptionInfo starts empty and is appended to the
            ' stack trace in the log.
            modOTError.InitError(sPath, sLogFileName)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)

        End Try

    End Sub

    Public Function ErrorOccurred() As Boolean

        Dim sExceptionInfo As String = String.Empty

        Try

            ' If a filtered exception is caught, the function returns its default value of False.
            ErrorOccurred = modOTError.ErrorOccurred()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)

        End Try

    End Function

    Public Sub ResetError()

        Dim sExceptionInfo As String = String.Empty

        Try

            modOTError.ResetError()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)

        End Try

    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String)

        Dim sExceptionInfo As String = String.Empty

        Try

            modOTError.AddFilterException(sExceptionTypeName)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Same as the overload above, but also passes an error number to modOTError.
    ''' </summary>
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)

        Dim sExceptionInfo As String = String.Empty

        Try

            modOTError.AddFilterException(sExceptionTypeName, nErrorNr)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)

        End Try

    End Sub

    Public Sub ReInitSecurity()

        Dim sExceptionInfo As String = String.Empty

        Try

            ' If goSecurity is Nothing, it stays Nothing, and no security object is created here.
            If Not goSecurity Is Nothing Then
                goSecurity = New CSecurity
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sExceptionInfo)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Compares two prices: -1, 0 or 1 as dA is below, equal to or above dB, where values closer than
    ''' 1E-07 count as equal, so 101.5 and 101.50000001 compare as 0.
    ''' </summary>
    Friend Function CompareDoubles(ByVal dA As Double, ByVal dB As Double) As Integer
        ' For NaN input the difference test fails and dA < dB is False, so the function returns 1.
        If Math.Abs(dA - dB) < 0.0000001 Then Return 0
        Return If(dA < dB, -1, 1)
    End Function

    ''' <summary>
    ''' Compares a Double price with a Single level at the Single's precision.
    ''' </summary>
    Friend Function CompareDoubleToSingle(ByVal dA As Double, ByVal fB As Single) As Integer
        ' Rounding dA to Single first makes values equal at Single precision. For example, 0.1
        ' against 0.1F returns 0, although as doubles 0.1 and CDbl(0.1F) differ.
        Dim fA As Single = CSng(dA)
        If fA = fB Then Return 0
        Return If(fA < fB, -1, 1)
    End Function

    ''' <summary>
    ''' ReadOnly fixes only the array reference, so the single element can still be reassigned.
    ''' </summary>
    Friend ReadOnly msLanguageDll() As String = New String() {"\Dlls\OTLanguage70.dll"}

End Module
