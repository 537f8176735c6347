' Builds the chart's popup submenus for systems, measurements and chart templates from the global
' collections and the template manager's directory tree. The systems menu copies every system into
' a list sorted by short name, skips proprietary ones, and sorts them into lettered or custom
' category submenus, with custom categories after the lettered ones. The measurements menu is one
' flat list. The template menu is built recursively, one submenu per non-empty directory, with the
' chart's current template checked.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic

Imports VTBase70
Imports VTGraphs70
Imports C1.Win.C1TrueDBGrid
Imports VTVotingEngine70
Imports VTUtility70

'******************************************************************************************
'Provides Chart options for a time plot
'******************************************************************************************

Partial Public Class CChart
    Implements INSChart
    Implements IOTGraph
    Implements IOTDataNotify
    Implements IOTAnalyzeNotify
    Implements IOTPicture
    Implements IOTGraphManager
    Implements IOTGraphNotify
    Implements IDisposable

    Private Function CreateSystemsMenu(ByVal sCaption As String, ByVal sMenuId As String) As CMenuItem

        Dim oMenu As CMenuItem
        Dim oItem As CMenuItem
        Dim oSystemItem As CMenuItem
        Dim sPrevItem As String
        ' Category submenus keyed by sort key, so they come out in key order when attached to the
        ' root menu.
        Dim oMenus As New SortedList(Of String, CMenuItem)
        ' Systems keyed by short name, so they are visited alphabetically; a repeated short name
        ' makes Add throw.
        Dim m_oAllSystems As New SortedList(Of String, CSystemBase)
        Dim sMenuCategory As String, sKey As String


        oMenu = New CMenuItem
        oMenu.Initialize(sCaption, sMenuId, False)
        If modSDK.gcolAllSystemObjects Is Nothing Then
            Return oMenu
        End If

        For i As Integer = 0 To modSDK.gcolAllSystemObjects.Count - 1
            m_oAllSystems.Add(CType(modSDK.gcolAllSystemObjects(modSDK.gcolAllSystemObjects.Keys(i)), CSystemBase).ShortName, CType(modSDK.gcolAllSystemObjects(modSDK.gcolAllSystemObjects.Keys(i)), CSystemBase))
        Next

        ' Uses the source count, which equals the sorted list's count once every Add has
        ' succeeded.
        For i As Integer = 0 To modSDK.gcolAllSystemObjects.Count - 1
            With m_oAllSystems(m_oAllSystems.Keys(i))
                If .Proprietary = False Then



                    sMenuCategory = .MenuCategory
                    ' With no category of its own, a system goes into a bucket chosen by the first
                    ' letter of its short name; for example, short name "macd" uppercases to 'M'
                    ' and lands in "K-M".
                    If sMenuCategory.Length = 0 Then
                        Select Case Char.ToUpper(.ShortName(0))
                            Case "A"c, "B"c, "C"c
                                sMenuCategory = "A-C"
                            Case "D"c, "E"c, "F"c, "G"c, "H"c, "I"c, "J"c
                                sMenuCategory = "D-J"
                            Case "K"c, "L"c, "M"c
                                sMenuCategory = "K-M"
                            Case "N"c, "O"c, "P"c
                                sMenuCategory = "N-P"
                            Case "Q"c, "R"c, "S"c
                                sMenuCategory = "Q-S"
                            Case "T"c, "U"c
                                sMenuCategory = "T-U"
                            Case "V"c, "W"c, "X"c, "Y"c, "Z"c
                                sMenuCategory = "V-Z"
                            Case Else
                                sMenuCategory = "Other"
                        End Select
                        sKey = sMenuCategory
                    Else
                        ' The "ZZZZ_" prefix sorts custom categories after the lettered buckets
                        ' while the caption keeps the plain category name.
                        sKey = "ZZZZ_" & sMenuCategory
                    End If

                    If oMenus.ContainsKey(sKey) Then
                        oItem = oMenus(sKey)
                    Else
                        oItem = New CMenuItem
                        oItem.Initialize(sMenuCategory, sMenuCategory, False)
                        oMenus.Add(sKey, oItem)
                    End If


                    ' The third argument is true when the submenu already holds a nonzero multiple
                    ' of 40 items (40, 80, ...). The caption puts the short name before a tab and
                    ' the full name after it, and the item id is the short name.
                    oSystemItem = oItem.AddItem("&" & .ShortName & " " & vbTab & .Name, .ShortName, (oItem.Count > 0 And (oItem.Count Mod 40) = 0))

                    ' The parent id is the top-level menu id, not the category submenu's id.
                    oSystemItem.ParentId = sMenuId
                End If
            End With
        Next i


        sPrevItem = ""
        For i As Integer = 0 To oMenus.Count - 1
            ' A separator goes in only once, just before the first custom category, because later
            ' custom keys find a "ZZZZ" predecessor.
            If oMenus.Keys(i).StartsWith("ZZZZ") Then
                If sPrevItem.StartsWith("ZZZZ") = False Then
                    oMenu.AddItem("-", "SplitterSystems1", False)
                End If
                oItem = oMenus(oMenus.Keys(i))
                oMenu.AddItem(oItem)
            Else
                oItem = oMenus(oMenus.Keys(i))
                oMenu.AddItem(oItem)
            End If
            sPrevItem = oMenus.Keys(i)
        Next i

        Return oMenu

    End Function


    Private Function CreateMeasurementsMenu(ByVal sCaption As String, ByVal sMenuId As String) As CMenuItem

        Dim oMenu As New CMenuItem
        Dim sName As String = ""
        oMenu.Initialize(sCaption, sMenuId, False)

        If modSDK.gcolAllMeasurements Is Nothing Then
            Return oMenu
        End If

        ' Items follow the collection's index order, and each key is both the caption and the id;
        ' index 40, 80 and so on get the flag set to true.
        For i As Integer = 0 To modSDK.gcolAllMeasurements.Count - 1
            sName = CStr(modSDK.gcolAllMeasurements.GetKey(i))
            oMenu.AddItem("&" & sName, sName, ((i > 0) And ((i Mod 40) = 0)))
        Next

        Return oMenu
    End Function

    Private Function CreateTemplateApplyMenu(ByVal oChart As VTCore70.CChart, ByVal sCaption As String, ByVal sMenuId As String) As CMenuItem

        Dim oMenu As New CMenuItem
        oMenu.Initialize(sCaption, sMenuId, False)
        SetTemplatesMenu(oMenu, modMain.goChartTemplateMgr.TemplateTree, oChart.Template.Name)

        Return oMenu
    End Function
    Private Sub SetTemplatesMenu(ByVal oMenu As CMenuItem, ByVal oTemplateTree As CDirectoryTree, ByVal sCurrentTemplate As String)

        Dim oItem As CMenuItem

        ' Directories with no items are skipped. The 40-item test counts directory entries too,
        ' because it uses the tree index.
        For i As Integer = 0 To oTemplateTree.NumItems - 1
            If oTemplateTree.Item(i).IsDirectory Then
                If oTemplateTree.Item(i).NumItems <> 0 Then
                    oItem = New CMenuItem
                    ' A submenu id chains the parent id and the directory name, so nested
                    ' directories get distinct ids.
                    oItem.Initialize(oTemplateTree.Item(i).Name, oMenu.Id & "_" & oTemplateTree.Item(i).Name, False)
                    oMenu.AddItem(oItem)
                    SetTemplatesMenu(oItem, oTemplateTree.Item(i), sCurrentTemplate)
                End If
            Else
                oMenu.AddItem(oTemplateTree.Item(i).Name, oTemplateTree.Item(i).Name, (i > 0 And (i Mod 40) = 0))
                ' The template whose name matches the chart's current template, ignoring case, is
                ' checked; the lookup finds the item by its name, which is also its id.
                oMenu.Item(oTemplateTree.Item(i).Name).Checked = StrComp(oTemplateTree.Item(i).Name, sCurrentTemplate, CompareMethod.Text) = 0
            End If
        Next i
    End Sub
End Class
