Partial Public Module modDelegates

    ''' <summary>
    ''' Makes a plug-in from its ProgID, "Assembly.Class". CreateObject makes the class whose ProgId
    ''' or full name fits; a ProgID that names none raises its error to the caller.
    ''' </summary>
    Public Delegate Function DelegateCreatePlottable(ByVal sProgID As String) As CIndicatorBase

    Public gdelCreatePlottable As DelegateCreatePlottable = AddressOf CreatePlottable

    Private Function CreatePlottable(ByVal sProgID As String) As CIndicatorBase
        Return CreateObject(sProgID)
    End Function

End Module
