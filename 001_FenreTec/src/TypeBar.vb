Option Strict On
Option Explicit On

''' <summary>
''' A record of a history file: the date and the quote of that day.
''' </summary>
Public Structure TypeBar
    Implements IComparable

    Public dDate As Date
    Public tQuote As TypeQuote

    ''' <summary>
    ''' Orders records by date.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return dDate.CompareTo(DirectCast(obj, TypeBar).dDate)
    End Function
End Structure
