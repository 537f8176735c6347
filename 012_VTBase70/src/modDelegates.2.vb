Partial Public Module modDelegates
End Module
