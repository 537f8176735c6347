' Declares delegate types for callbacks taking no argument, or one Integer, Single, String or
' Boolean, or a periodicity and compression pair, plus getters returning a Single, String or
' Boolean.
Partial Public Module modDelegates
    Public Delegate Sub DelegateThreadSynchSub()
    Public Delegate Sub DelegateThreadSynchSubInteger(nValue As Integer)
    Public Delegate Sub DelegateThreadSynchSubSingle(fValue As Single)
    Public Delegate Sub DelegateThreadSynchSubString(sValue As String)
    Public Delegate Sub DelegateThreadSynchSubBoolean(bValue As Boolean)
    Public Delegate Sub DelegateThreadSynchSubPC(nPeriodicity As enuPeriodicity, nCompression As Int16)

    Public Delegate Function DelegateGetSingle() As Single
    Public Delegate Function DelegateGetString() As String
    Public Delegate Function DelegateGetBoolean() As Boolean

End Module
