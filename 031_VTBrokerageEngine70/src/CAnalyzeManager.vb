Option Strict On
Option Explicit On

Imports VTBase70

''' <summary>
''' The analysis notifications of the broker clients and their trade plans: an object given to
''' Notify is subscribed to the signal watch's analysis notifications until UnNotify or Dispose.
''' </summary>
Friend Class CAnalyzeManager
    Implements IAnalyzeManager

    Private moSignalWatch As IOTSignalWatch
    Private mcolHandles As New Generic.Dictionary(Of INSAnalyzeNotify, String)

    Friend Sub New(ByVal oSignalWatch As IOTSignalWatch)
        moSignalWatch = oSignalWatch
    End Sub

    Public Sub Notify(ByVal oNotify As INSAnalyzeNotify) Implements IAnalyzeManager.Notify
        Dim sHandle As String = String.Empty

        If moSignalWatch Is Nothing OrElse mcolHandles.ContainsKey(oNotify) Then Exit Sub
        moSignalWatch.SubscribeAnalyzeNotification(oNotify, sHandle)
        mcolHandles.Add(oNotify, sHandle)
    End Sub

    Public Sub UnNotify(ByVal oNotify As INSAnalyzeNotify) Implements IAnalyzeManager.UnNotify
        If Not mcolHandles.ContainsKey(oNotify) Then Exit Sub
        moSignalWatch.UnSubscribeAnalyzeNotification(mcolHandles(oNotify))
        mcolHandles.Remove(oNotify)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oNotify As INSAnalyzeNotify In New Generic.List(Of INSAnalyzeNotify)(mcolHandles.Keys)
            UnNotify(oNotify)
        Next
    End Sub

End Class
