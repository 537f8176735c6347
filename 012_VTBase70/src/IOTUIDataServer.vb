' Declares a small COM-visible contract for user-facing services: retrying a real-time login,
' showing a message box that returns the chosen button as an Integer, logging text and switching
' animation on or off.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<GuidAttribute("6DC6DF09-080B-47F1-8C79-C9D881098BB6")> _
Public Interface IOTUIDataServer

    Function RetryRTLogin(ByVal sMessage As String, _
                          ByVal sTitle As String, _
                          ByVal bModifySettings As Boolean) As Boolean

    ' Shows the VT message box
    Function ShowMsgBox(ByVal sPrompt As String, _
                        ByVal nButtons As Integer, _
                        ByVal sTitle As String) As Integer

    Sub Log(ByVal sMessage As String)
    Sub EnableAnimation(ByVal bEnabled As Boolean)


End Interface
