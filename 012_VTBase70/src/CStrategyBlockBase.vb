Option Strict Off
Option Explicit On

''' <summary>
''' Base of the blocks that strategies are built from.
''' </summary>
Public MustInherit Class CStrategyBlockBase

    ''' <summary>
    ''' Adds a parameter to the strategy finder: its descriptions, its field type, whether it is
    ''' fixed, then its value, minimum and maximum.
    ''' </summary>
    Public Delegate Sub DelegateAddStrategyFinderParameter(ByVal asDescriptions() As String, ByVal nType As enuFieldType, ByVal bFixed As Boolean, ByVal fValue As Single, ByVal fMinimum As Single, ByVal fMaximum As Single)

    ''' <summary>
    ''' Adds a block to the strategy maker.
    ''' </summary>
    Public Delegate Sub DelegateAddStrategyMakerBlock(ByVal oBlock As INSStrategyBlock)

End Class
