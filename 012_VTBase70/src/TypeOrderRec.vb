Imports System.Runtime.InteropServices

<Guid("58BFC468-128A-4665-BB21-D2C62F07C1EA")> _
Public Structure TypeOrderRec
    Public lSigEntryRec As Integer
    Public lSigEntryTBO As Integer
    Public nSigEntryMask As Integer
    Public lSigEntrySigIndex As Integer
    Public lSigExitRec As Integer
    Public lSigExitTBO As Integer
    Public lSigExitSigIndex As Integer
    Public nSigExitMask As Integer
    Public lEntryTBO As Integer
    Public lEntrySigIndex As Integer
    Public nEntryMask As Integer
    Public lExitTBO As Integer
    Public lExitSigIndex As Integer
    Public nExitMask As Integer
    ''' <summary>
    ''' For example, 09:30 is 9 × 60 + 30 = 570; a time of day in minutes lies in the range 0 to
    ''' 1439.
    ''' </summary>
    Public nEntryExecution As Integer 'Represents the time of the day (in minutes) at which a strategy was entered.
    <MarshalAs(UnmanagedType.VariantBool)> _
    Public bMechanical As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> _
    Public bLong As Boolean 'variables indicating whether the entry signal generating the signal is long or short
End Structure
