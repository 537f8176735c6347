Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' COM identity of the script change notice. The GUID and the member order must stay fixed.
''' </summary>
<GuidAttribute("BFC95D97-AA59-4255-BD4C-AE10ED26E288")> _
Public Interface IOTVBAScriptNotify

    ' The name of this notify
    ReadOnly Property VBAScriptNotifyName() As String

    ' The unique id
    Property VBAScriptNotifyUniqueID() As Integer

    ' The prority of the notify, higher priorities
    ' are called before lower priorities.
    ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority

    ' Notifies the JIT to delete the user script.
    Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, _
                         ByVal sProgID As String)

    ''' <summary>
    ''' anType and asProgID are paired, as in VBAScriptDeleted, but here they are arrays and ByRef.
    ''' </summary>
    Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, _
                         ByRef asProgID() As String)

    ''' <summary>
    ''' A separate call after VBAScriptChanged.
    ''' </summary>
    Sub VBAScriptChangedFinalCall()
    ''' <summary>
    ''' Takes an enuVBACompileProject rather than a script type.
    ''' </summary>
    Sub DelegatesUpdated(ByVal nType As enuVBACompileProject)
End Interface
