' Shows a CMenuItem tree as a WinForms ContextMenu and passes clicks from any item in that tree
' out through a single Click event. Initialize must run before Show: it builds the ContextMenu
' from the root's top-level items and hooks click handlers throughout the tree. Show either places
' the menu on a raw window handle, using a hidden zero-size helper control as its anchor, or
' places it directly on a WinForms control. Each public member logs exceptions accepted by the
' native-exception filter instead of letting them propagate.
Imports System.Runtime.InteropServices
Imports VTBase70

<ComClass("2EE97BFA-3017-4A0B-84E0-133295C84E21", "54C61C8C-37E9-4EAD-A3B1-D44BFE2DA429", "D23AFE18-23D7-4B45-BE0F-2549D9FC81B4")> _
Public Class CContextMenu
Implements System.IDisposable

Public Event Click(ByVal sParentId As String, ByVal sId As String)

''' <summary>
''' Created with the instance, so Show(hWnd) always has a handle to reparent, even before any other
''' control exists.
''' </summary>
Private moDummyCtl As New System.Windows.Forms.Control

Private moMenuItem As CMenuItem
Private moContextMenu As System.Windows.Forms.ContextMenu

Private Declare Function SetParent Lib "user32" (ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr

Public Sub Initialize(ByVal oMenu As CMenuItem)

  Const sPROC As String = "CContextMenu.Initialize"
  Dim sNativStack As String = String.Empty

  Try
    moMenuItem = oMenu

    ' The array is sized to the item count, so an empty menu gives bounds 0 To -1, an empty array
    ' and a menu with no entries.
    Dim oSysMenuItems(0 To oMenu.Menu.MenuItems.Count - 1) As System.Windows.Forms.MenuItem
    oMenu.Menu.MenuItems.CopyTo(oSysMenuItems, 0)

    moContextMenu = New System.Windows.Forms.ContextMenu(oSysMenuItems)

    AddItemClickHandlers(moMenuItem)

  Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativStack)
    LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativStack, False)
  End Try
End Sub

Public ReadOnly Property Menu() As CMenuItem
  Get

    Const sPROC As String = "CContextMenu.Menu()[get]"
    Dim sNativStack As String = String.Empty

    Try
      Menu = moMenuItem

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativStack)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativStack, False)
    End Try
  End Get
End Property

''' <summary>
''' Recurses depth-first, hooking each node before its children, so every item at every level routes
''' its click to Menu_Click.
''' </summary>
Private Sub AddItemClickHandlers(ByVal oMenu As CMenuItem)
  ' NOTE: We add handler for parent menu itself first, so that the Click
  ' event is fired in the right order.
  AddHandler oMenu.Click, AddressOf Menu_Click

  Dim oItem As CMenuItem

  For Each oItem In oMenu.Items.Values
    AddItemClickHandlers(oItem)
  Next
End Sub

Public Sub Dispose() Implements System.IDisposable.Dispose
  Const sPROC As String = "CContextMenu.Dispose"
  Dim sNativStack As String = String.Empty

  Try
    ' Each member is set to Nothing after disposal, so a second Dispose call skips it.
    If Not moContextMenu Is Nothing Then
      moContextMenu.Dispose()
      moContextMenu = Nothing
    End If

    If Not moMenuItem Is Nothing Then
      moMenuItem.Dispose()
      moMenuItem = Nothing
    End If

    If Not moDummyCtl Is Nothing Then
      moDummyCtl.Dispose()
      moDummyCtl = Nothing
    End If

  Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativStack)
    LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativStack, False)
  End Try
End Sub

''' <summary>
''' Forwards the parent id and item id unchanged to the public Click event.
''' </summary>
Private Sub Menu_Click(ByVal sParentId As String, ByVal sId As String)
  Const sPROC As String = "CContextMenu.Menu_Click"
  Dim sNativStack As String = String.Empty

  Try
    RaiseEvent Click(sParentId, sId)

  Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativStack)
    LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativStack, False)
  End Try
End Sub

Public Sub Show(ByVal hWnd As IntPtr, ByVal nX As Integer, ByVal nY As Integer)
  Const sPROC As String = "CContextMenu.Show"
  Dim sNativStack As String = String.Empty

  Try
    ' Making the helper a child of hWnd puts its Location in hWnd's client coordinates. For
    ' example, nX=10 and nY=20 place the zero-size anchor, and so the menu's corner at point (0,0)
    ' of the anchor, at 10,20 inside that window.
    SetParent(moDummyCtl.Handle, hWnd)
    moDummyCtl.Size = New Size(0, 0)
    moDummyCtl.Location = New Point(nX, nY)
    moContextMenu.Show(moDummyCtl, New Point(0, 0))

  Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativStack)
    LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativStack, False)
  End Try
End Sub

Public Sub Show(ByVal oCtl As System.Windows.Forms.Control, ByVal nX As Integer, ByVal nY As Integer)
  Const sPROC As String = "CContextMenu.Show"
  Dim sNativStack As String = String.Empty

  Try
    ' Here nX and nY are already relative to oCtl, so no helper control or reparenting is needed.
    moContextMenu.Show(oCtl, New Point(nX, nY))

  Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativStack)
    LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativStack, False)
  End Try
End Sub

End Class
