' Abstract base holding state shared by trade-period objects: periodicity, compression, an offset
' with its own periodicity, a holiday flag and a list of notification sinks. Subclasses supply
' initialization, teardown, reset, refresh and exchange details. Callers pair AddReference with
' FreeReference, and ReferenceCount reports the running balance of those calls.
Option Strict Off
Option Explicit On

Public MustInherit Class CTradePeriodPCBase
    Protected mnPeriodicity As VTBase70.enuPeriodicity = -100
    Protected mnCompression As Short = 0
    Protected mnOffset As Integer = 0
    Protected mnOffsetPeriodicity As VTBase70.enuPeriodicity = -100
    Protected mbIgnoreHolidays As Boolean
    ''' <summary>
    ''' One-based VB Collection of notification sinks, matched by object identity when removed.
    ''' </summary>
    Protected mcolNotify As New Collection
    Protected mlRefCount As Integer = 0

    Friend MustOverride Sub Initialize(ByVal oTradePeriod As CTradePeriod, ByVal nPeriodicity As VTBase70.enuPeriodicity, ByVal nCompression As Short)
    Friend MustOverride Sub Terminate()
    Friend MustOverride Sub Destroy()
    Friend MustOverride Sub Reset()
    Friend MustOverride Sub Refresh(ByVal oTradePeriod As CTradePeriod)
    Friend MustOverride ReadOnly Property Country() As String
    Friend MustOverride ReadOnly Property Exchange() As String
    Friend MustOverride ReadOnly Property CalculatedTimeZone() As VTBase70.enuNSTimeZone
    Friend Property Offset() As Integer
        Get
            Offset = mnOffset
        End Get
        Set(ByVal oValue As Integer)
            mnOffset = oValue
        End Set
    End Property
    Friend Property OffsetPeriodicity() As VTBase70.enuPeriodicity
        Get
            OffsetPeriodicity = mnOffsetPeriodicity
        End Get
        Set(ByVal oValue As VTBase70.enuPeriodicity)
            mnOffsetPeriodicity = oValue
        End Set
    End Property
    Friend Property IgnoreHolidays() As Boolean
        Get
            IgnoreHolidays = mbIgnoreHolidays
        End Get
        Set(ByVal Value As Boolean)
            mbIgnoreHolidays = Value
        End Set
    End Property

    Friend Sub AddReference(ByVal oNotify As VTUtility70.ITradePeriodNotify)
        If Not (oNotify Is Nothing) Then
            mcolNotify.Add(oNotify)
        End If
        ' The count rises even when no sink is given, so it can exceed the number of stored sinks.
        mlRefCount = mlRefCount + 1
    End Sub

    Friend Sub FreeReference(ByVal oNotify As VTUtility70.ITradePeriodNotify)
        Dim i As Integer
        If Not (oNotify Is Nothing) Then
            ' The loop bound is fixed when the loop starts, so Exit For after a removal keeps
            ' later indices from running past the shrunken collection.
            For i = 1 To mcolNotify.Count
                If mcolNotify.Item(i) Is oNotify Then
                    mcolNotify.Remove(i)
                    Exit For
                End If
            Next i
        End If
        ' Decremented whether or not a matching sink was found.
        mlRefCount = mlRefCount - 1
    End Sub

    Friend ReadOnly Property ReferenceCount() As Integer
        Get
            ReferenceCount = mlRefCount
        End Get
    End Property
End Class
