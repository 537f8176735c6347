Option Strict On
Option Explicit On

''' <summary>
''' A window that is never shown: work from other threads (timers, server callbacks) is queued
''' onto the thread that made it through Invoke/BeginInvoke. Make it on the user interface thread;
''' its handle is created with it, so the queue works without showing it.
''' </summary>
Public Class frmThreadSynch

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        CreateHandle()
    End Sub

End Class
