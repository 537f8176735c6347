''' <summary>
''' Holds one argument's name, type text, bIsBar and bIsArray flags, parameter name and
''' original-argument text, with three constructors that each fill a different subset of these
''' fields.
''' </summary>
Friend Structure ArgumentsSet

    Public sArgumentName As String
    Public sArgumentType As String
    Public sParameterName As String
    Public sOriArgument As String

    Public bIsBar As Boolean
    Public bIsArray As Boolean

    ''' <summary>
    ''' The type defaults to "Single", while sParameterName and sOriArgument stay Nothing rather
    ''' than the "" the other constructors set.
    ''' </summary>
    Public Sub New(ByVal sName As String)
        sArgumentName = sName
        sArgumentType = "Single"
    End Sub

    ''' <summary>
    ''' bIsArray keeps its default of False here.
    ''' </summary>
    Public Sub New(ByVal sName As String, ByVal sType As String, ByVal bBar As Boolean)
        sArgumentName = sName
        sArgumentType = sType
        bIsBar = bBar
        sParameterName = ""
        sOriArgument = ""
    End Sub

    Public Sub New(ByVal sName As String, ByVal sType As String, ByVal bBar As Boolean, ByVal bArray As Boolean)
        sArgumentName = sName
        sArgumentType = sType
        bIsBar = bBar
        bIsArray = bArray
        sParameterName = ""
        sOriArgument = ""
    End Sub

End Structure
