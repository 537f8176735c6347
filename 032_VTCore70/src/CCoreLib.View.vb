Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VTBase70
Imports VTUtility70

''' <summary>
''' The core's views: the focus lists (View > List, View > List 2), the geometry server switch and
''' View > Reset.
''' </summary>
Partial Public Class CCoreLib

    Private Const FOCUS_LIST_TABLE As String = "FocusList"
    Private Const FOCUS_LIST_ALL_TABLE As String = "FocusList_All Strategies"

    ''' <summary>
    ''' The windows of View > List (0) and View > List 2 (1), Nothing while closed.
    ''' </summary>
    Private ReadOnly mafrmFocusList(1) As frmFocusList

    ''' <summary>
    ''' View > List: opens or closes the focus list of the profile's symbols.
    ''' </summary>
    Public Sub mnuViewListClick() Implements IVTMDIMain.mnuViewListClick
        ToggleFocusList(0, FOCUS_LIST_TABLE, TL("Focus List"))
    End Sub

    ''' <summary>
    ''' View > List 2: opens or closes the focus list of all strategies' signals.
    ''' </summary>
    Public Sub mnuViewList2Click() Implements IVTMDIMain.mnuViewList2Click
        ToggleFocusList(1, FOCUS_LIST_ALL_TABLE, TL("Focus List - %1", VTProcess70.ALLSTRATEGIES))
    End Sub

    Private Sub ToggleFocusList(ByVal nList As Integer, ByVal sTable As String, ByVal sCaption As String)
        Dim sNativeInfo As String = String.Empty
        Try
            If Not mafrmFocusList(nList) Is Nothing Then
                mafrmFocusList(nList).Close()
                Exit Sub
            End If
            mafrmFocusList(nList) = New frmFocusList(sTable, sCaption)
            AddHandler mafrmFocusList(nList).FormClosed, Sub() FocusListClosed(nList)
            mafrmFocusList(nList).Show(CType(moMainUI, Form))
            SetFocusListChecked(nList, True)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub FocusListClosed(ByVal nList As Integer)
        mafrmFocusList(nList) = Nothing
        SetFocusListChecked(nList, False)
    End Sub

    Private Sub SetFocusListChecked(ByVal nList As Integer, ByVal bChecked As Boolean)
        If moMainUI Is Nothing Then Exit Sub
        If nList = 0 Then moMainUI.mnuViewListChecked = bChecked Else moMainUI.mnuViewList2Checked = bChecked
    End Sub

    ''' <summary>
    ''' Whether the focus list (View > List) is open; setting it opens or closes it.
    ''' </summary>
    Private Property FLVisible() As Boolean Implements IOTProcessCallback.FLVisible
        Get
            Return Not mafrmFocusList(0) Is Nothing
        End Get
        Set(ByVal Value As Boolean)
            If Value <> FLVisible Then mnuViewListClick()
        End Set
    End Property

    ''' <summary>
    ''' Reads the open focus lists again (the world changed).
    ''' </summary>
    Private Sub FLRefresh() Implements IOTProcessCallback.FLRefresh
        For Each oList As frmFocusList In mafrmFocusList
            If Not oList Is Nothing Then oList.RefreshList()
        Next oList
    End Sub

    ''' <summary>
    ''' Tools > Enable Geometry Server: the analysis keeps each symbol's geometry up to date.
    ''' </summary>
    Public Sub mnuToolsEnableGeometryServerClick() Implements IVTMDIMain.mnuToolsEnableGeometryServerClick
        SetGeometryServer(True)
    End Sub

    Public Sub mnuToolsDisableGeometryServerClick() Implements IVTMDIMain.mnuToolsDisableGeometryServerClick
        SetGeometryServer(False)
    End Sub

    Private Sub SetGeometryServer(ByVal bOn As Boolean)
        goGlobals.GeometryServer = bOn
        If Not moMainUI Is Nothing Then moMainUI.UpdateMenuStatus(bOn, False, False, False)
        modOTError.Log("Geometry server: {0}", bOn)
    End Sub

    ''' <summary>
    ''' View > Reset: after asking, resets every symbol's geometry and puts the main window back
    ''' where it stood before the saved layout moved it.
    ''' </summary>
    Public Sub mnuViewResetClick() Implements IVTMDIMain.mnuViewResetClick
        Dim sNativeInfo As String = String.Empty
        Try
            If Not gbAutoTesting AndAlso MsgBox(TL("Reset the view: every symbol's geometry and the window layout?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("Reset View")) <> MsgBoxResult.Yes Then Exit Sub
            VTProcess70.goAnalyzeServer.ResetGeometry()
            If Not moMainUI Is Nothing AndAlso Not moDefaultBounds.IsEmpty Then
                Dim oForm As Form = CType(moMainUI, Form)
                oForm.WindowState = FormWindowState.Normal
                oForm.Bounds = moDefaultBounds
                goGlobals.goIni.SaveFormPosition(oForm)
            End If
            modOTError.Log("View reset")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
