Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modLocalize
Imports VTBase70.modOTError
Imports VTUtility70
Imports VTUtility70.modAppUtils
Imports VTUtility70.modDBUtils
Imports VTVBA70
Imports VTVBA70.CIDE
Imports VTVBA70.modGlobals


<ComClass("1C9BB73C-1ECA-4EF7-9DCF-C7D9BCD6A69E", "FABD4EFE-4833-4312-B7AE-AC1A1A275839", "5499B1F4-B18F-475F-8400-722C6A2EF160")> Partial Public Class CSymbolList

    ''' <summary>
    ''' A symbol list: its criteria rules, start lists, static symbols and sub-lists, plus compiling
    ''' and evaluating those rules. Each member catches only exceptions FilterNativeException
    ''' accepts; others reach the caller. A caught exception is logged, and the member returns its
    ''' type's default (False, 0 or Nothing) when no result had been assigned.
    ''' </summary>
    Private msListName As String                                'The name of the List
    Private msListID As String                                  'The NV ID for our List
    Private msFolderID As String                                'Is no longer built on. Used to get the ParentListID
    Private msFolderLookupID As String                          'The ID used to build a User List
    Private msParentListID As String                            'The ListID of the parent for this List
    Private msDescription As String                             'Description of our list
    Private msScript As String                                  'The script for our List
    Private msSQLText As String                                 'The Query criteria for our List
    Private msTemplate As String
    Private mnPeriodicity As enuPeriodicity                     'The Periodicity of our List's script
    Private mnCompression As Integer                            'The Compression of our List's script
    Private mbIsDeletable As Boolean                            'Is the List deletable?
    Private mbIsEditable As Boolean                             'Is the List editable?
    Private mbIsViewable As Boolean                             'Is the List viewable?
    Private mbIsClonable As Boolean                             'Is the List clonable
    Private mbIsAnalyzed As Boolean                             'Is the List in an Analyzed state?
    Private mbIsAlwaysAnalyzed As Boolean                       'Is the List always Analyzed?
    Private mbIsQueryBased As Boolean                           'Do we Query this List?
    ''' <summary>
    ''' Set through BasedOn from the first character of a string; IsAnalyzable accepts only F, D or
    ''' M.
    ''' </summary>
    Private mcBasedOn As Char                                   'What type of list is this?
    Private msPassword As String                                'Unused
    Private mnListType As enuListType                           'The list type
    Private mnUpdateInterval As Integer                         'Unused
    Private mnPassedCount As Integer                            'Number of symbols that pass through our List
    Private mdLastEdited As Date                                'Date the symbols was last Edited
    Private mdLastCalculated As Date                            'Date the symbols was last calculated
    Private mcolCriteriaRules As CCriteriaRuleCollection        'Our Criteria Rule collection for this List
    Private mcolSubListColl As CSymbolListCollection            'Our collection of sublists
    Private moStartLists As CSymbolListCollection               'Our Start List collection
    Private moStaticSymbols As SortedList                       'Our Static Symbol collection
    Private masStartListIDs As ArrayList                        'An ArrayList used to store the Start List IDs when we are loading the
    'Symbol List objects to populate.
    Private moSymbols As DataTable          'Public - Symbol table (used only by temporary symtmp.mdb list) - not technically persisted inside symlist.mdb database
    Private msVTGroupName As String                             'Name of the VT Group

    Public Shadows Property VTGroupName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                VTGroupName = msVTGroupName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            If IsValidListName(Value) Then msVTGroupName = Value Else MsgBox("Invalid List Name", vbOKOnly, "Invalid List Name")
        End Set
    End Property

    Public Shadows ReadOnly Property Lists() As CSymbolListCollection
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Created on first read, so callers never get Nothing. HasChildren and the
                ' recursive walks rely on this.
                If mcolSubListColl Is Nothing Then mcolSubListColl = New CSymbolListCollection

                Lists = mcolSubListColl
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows ReadOnly Property StartLists() As CSymbolListCollection
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Created on first read. AddStartList relies on this to initialise moStartLists
                ' before using the field directly.
                If moStartLists Is Nothing Then moStartLists = New CSymbolListCollection

                StartLists = moStartLists
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property StartListIDs() As ArrayList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If masStartListIDs Is Nothing Then masStartListIDs = New ArrayList

                StartListIDs = masStartListIDs
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    Public Shadows Property CriteriaRules() As CCriteriaRuleCollection
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If mcolCriteriaRules Is Nothing Then mcolCriteriaRules = New CCriteriaRuleCollection

                CriteriaRules = mcolCriteriaRules
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As CCriteriaRuleCollection)
            ' Nothing is accepted; the getter then creates an empty collection on the next read.
            mcolCriteriaRules = Value
        End Set
    End Property

    Public ReadOnly Property LastCriteriaRule() As CCriteriaRule
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Returns Nothing when there are no rules.
                If CriteriaRules.Count > 0 Then
                    LastCriteriaRule = CriteriaRules(CriteriaRules.Count - 1)
                Else
                    LastCriteriaRule = Nothing
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Key and value are both the symbol text.
    ''' </summary>
    Public ReadOnly Property StaticSymbols() As SortedList
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If moStaticSymbols Is Nothing Then moStaticSymbols = New SortedList

                StaticSymbols = moStaticSymbols
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows Property Symbols() As DataTable
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbols = moSymbols
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(Value As DataTable)
            moSymbols = Value
        End Set
    End Property


    Public Shadows Property ListName() As String 'Our List name
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ListName = msListName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            ' An empty name is ignored without notice. A rename also changes ListFileName, so the
            ' formulas must be compiled again under the new name before Evaluate.
            If IsValidListName(Value) Then
                If SetAttributeAtDatabase(Value) Then msListName = Value   'Update DB saved attribute
            End If
        End Set
    End Property

    ''' <summary>
    ''' Example: ID "-12" gives "LIST_U12" and "34" gives "LIST_34". This must stay in step with
    ''' BuildListShortName, because the name is the [Symbols] column Evaluate sets and SQLText
    ''' tests.
    ''' </summary>
    Public ReadOnly Property ListShortName() As String           'Our short name
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' msListID must be non-empty; Substring(0, 1) throws on an empty string.
                If msListID.Substring(0, 1) = "-" Then
                    ListShortName = "LIST_U" & msListID.Substring(1)
                Else
                    ListShortName = "LIST_" & msListID
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property ListFileName() As String           'Our list file name
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ListFileName = CSymbolList.ListFileName(msListName)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Lets callers derive the formula module base name from a list name without an instance. Both
    ''' forms go through MakeValidVBAFileName.
    ''' </summary>
    Public Shared ReadOnly Property ListFileName(sListName As String) As String  'Our list file name
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ListFileName = MakeValidVBAFileName(sListName)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows Property ListID() As String 'Our NV ID
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ListID = msListID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            msListID = Value
        End Set
    End Property

    Public Shadows ReadOnly Property DescriptiveID() As String     'An ID used claim our criteria rules that aren't assigned to anything
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim sPrefix As String = ""

                ' Example: a custom list with ID 42 gives "CustList42". Any other list type gets
                ' no prefix and returns the bare ID.
                Select Case ListType
                    Case enuListType.enuSystemList
                        sPrefix = "SysList"
                    Case enuListType.enuCustomList
                        sPrefix = "CustList"
                    Case enuListType.enuIndustryGroupList
                        sPrefix = "IGList"
                    Case enuListType.enuCustomGroup
                        sPrefix = "CustGroup"
                    Case enuListType.enuStaticSymbolList
                        sPrefix = "StatList"
                End Select

                DescriptiveID = sPrefix & msListID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows Property ParentListID() As String 'The ListID of the parent
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ParentListID = msParentListID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            msParentListID = Value
        End Set
    End Property

    Public Shadows Property FolderID() As String   'The ID of the parent list's folder - LEGACY USE ONLY
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                FolderID = msFolderID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            msFolderID = Value
        End Set
    End Property

    Public Shadows Property FolderLookupID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                FolderLookupID = msFolderLookupID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            msFolderLookupID = Value
        End Set
    End Property

    Public Shadows Property Description() As String  'The description of the list
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Description = msDescription
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            msDescription = Value
        End Set
    End Property

    Public Shadows Property Script() As String  'The list's script
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Script = msScript
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            msScript = Value
        End Set
    End Property

    Public Shadows Property SQLText() As String  'The criteria for this list
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SQLText = msSQLText
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            msSQLText = Value
        End Set
    End Property

    Public Shadows Property UpdateInterval() As Integer 'Not used
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                UpdateInterval = mnUpdateInterval
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As Integer)
            mnUpdateInterval = Value
        End Set
    End Property


    '*
    '* generate SQL text with condition for all active underlying symbols of this symbol list
    '*
    Public ReadOnly Property SQLTextActive() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Example: "[LIST_5] <> 0" gives "([LIST_5] <> 0) AND ([Status]='A')". The
                ' parentheses keep an OR in the criteria from binding past the AND. Empty criteria
                ' are returned as they are, without the status filter.
                If msSQLText.Length > 0 Then
                    SQLTextActive = "(" & msSQLText & ") AND " & "([Status]='A')"
                Else
                    SQLTextActive = msSQLText
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows Property IsEditable() As Boolean   'Is this list editable?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IsEditable = mbIsEditable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsEditable = Value
        End Set
    End Property

    Public Shadows Property IsViewable() As Boolean   'Is this list viewable?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IsViewable = mbIsViewable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsViewable = Value
        End Set
    End Property

    Public Shadows Property IsDeletable() As Boolean         'Is this list deletable
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IsDeletable = mbIsDeletable
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsDeletable = Value
        End Set
    End Property

    Public Shadows ReadOnly Property IsClonable() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Only lists that are not query based can be cloned.
                IsClonable = Not IsQueryBased
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property

    Public Shadows Property IsAnalyzed() As Boolean           'Is this list Analyzed?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IsAnalyzed = mbIsAnalyzed
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' While IsAlwaysAnalyzed is True, any assignment leaves IsAnalyzed True.
            If IsAlwaysAnalyzed Then
                mbIsAnalyzed = True
            Else
                mbIsAnalyzed = Value
            End If
        End Set
    End Property

    Public Shadows ReadOnly Property IsAnyChildAnalyzed() As Boolean 'Are any of the children of this List Analyzed?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim oList As CSymbolList

                ' Recursive, stopping at the first analyzed descendant.
                For Each oList In Lists
                    If oList.IsAnalyzed Or oList.IsAnyChildAnalyzed Then
                        IsAnyChildAnalyzed = True
                        Exit Property
                    End If
                Next oList

                IsAnyChildAnalyzed = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows Property IsAlwaysAnalyzed() As Boolean 'Is this list allways Analyzed?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IsAlwaysAnalyzed = mbIsAlwaysAnalyzed
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsAlwaysAnalyzed = Value
            ' Clearing IsAlwaysAnalyzed does not clear IsAnalyzed.
            If mbIsAlwaysAnalyzed = True Then IsAnalyzed = True
        End Set
    End Property


    Public Shadows Property IsQueryBased() As Boolean   'Is this list query based?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IsQueryBased = mbIsQueryBased
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIsQueryBased = Value
        End Set
    End Property

    Public Shadows Property BasedOn() As String                   'What type of list is this?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                BasedOn = mcBasedOn
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Only the first character is kept, and an empty string throws
            ' IndexOutOfRangeException. The values set in this class are F, M, U and G;
            ' IsAnalyzable also accepts D.
            mcBasedOn = Value.ToCharArray()(0)
        End Set
    End Property

    Public Shadows ReadOnly Property IsUserList() As Boolean 'Is this a User List
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Custom groups are excluded before ListID is parsed. For the rest ListID must
                ' parse as Int32, and a negative ID marks a user list, matching the "LIST_U" short
                ' name.
                IsUserList = Not IsCustomGroup AndAlso Convert.ToInt32(ListID) < 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows ReadOnly Property IsOmniScan() As Boolean 'Is this an Omniscan
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Every list type except static lists and custom groups counts.
                IsOmniScan = Not (IsStatic() OrElse IsCustomGroup())
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows ReadOnly Property IsStatic() As Boolean       'Is this a static list?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IsStatic = (ListType = enuListType.enuStaticSymbolList)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows ReadOnly Property IsCustomGroup() As Boolean     'Is this a static group?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IsCustomGroup = (ListType = enuListType.enuCustomGroup)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


    Public Shadows ReadOnly Property IsIndustryGroup() As Boolean 'Is this an Industry List
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dim nLookUpID As Integer = 0

                ' An empty, non-numeric or non-positive FolderLookupID means not an industry
                ' group.
                If FolderLookupID.Length > 0 AndAlso IsNumeric(FolderLookupID) Then
                    nLookUpID = CInt(FolderLookupID)
                End If

                IsIndustryGroup = (nLookUpID > 0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows Property Template() As String   'Our Template
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Template = msTemplate
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            msTemplate = Value
        End Set
    End Property

    Public Shadows Property ListType() As enuListType  'Our List type
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ListType = mnListType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As enuListType)
            mnListType = Value
        End Set
    End Property

    Public Shadows ReadOnly Property HasChildren() As Boolean 'Does this list have children?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasChildren = (Lists.Count > 0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Shadows Property Count() As Integer   'How many symbols passed this List?
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Count = mnPassedCount
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnPassedCount = Value
        End Set
    End Property

    Public Shadows Property Periodicity() As enuPeriodicity           'Our List script's Periodicity
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Periodicity = mnPeriodicity
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuPeriodicity)
            mnPeriodicity = Value
        End Set
    End Property

    Public Shadows Property Compression() As Integer         'Our List script's Compression
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Compression = mnCompression
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As Integer)
            mnCompression = Value
        End Set
    End Property

    Public Shadows Property CountText() As String                'Count formatted as text
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Example: 12345 gives "12,345", using the current culture's group separator.
                CountText = String.Format("{0:#,##0}", mnPassedCount)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Text that is not numeric is ignored and the count is kept.
            If IsNumeric(Value) Then mnPassedCount = Convert.ToInt32(Value)
        End Set
    End Property

    Public Property LastEdited() As Date                      'Last date the symbols on this list were edited
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' An unset (default) Date is replaced by Now on first read and stored, so later
                ' reads cannot tell it was never set. Only the date part is compared here;
                ' LastCalculated compares the full value.
                If mdLastEdited.Date = #12:00:00 AM# Then mdLastEdited = Now

                LastEdited = mdLastEdited
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLastEdited = Value
        End Set
    End Property

    Public Property LastCalculated() As Date             'Last date the symbols were calculated - probably not used
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                If mdLastCalculated = #12:00:00 AM# Then mdLastCalculated = Now

                LastCalculated = mdLastCalculated
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            mdLastCalculated = Value
        End Set
    End Property

    Public ReadOnly Property ContainsTechnicalFormulas() As Boolean  'Does this list have technical formulas in it
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                For Each oRule As CCriteriaRule In CriteriaRules()
                    If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse _
                        IsQuoteBasedRule(oRule) Then

                        ContainsTechnicalFormulas = True
                        Exit Property
                    End If
                Next oRule

                ContainsTechnicalFormulas = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Same mapping as ListShortName, from an Integer: -12 gives "LIST_U12", 34 gives "LIST_34".
    ''' </summary>
    Public Shared Function BuildListShortName(nID As Integer) As String
        Dim sNativeInfo As String = String.Empty
        Try
            If nID < 0 Then
                BuildListShortName = "LIST_U" & Math.Abs(nID).ToString()
            Else
                BuildListShortName = "LIST_" & nID.ToString()
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function IsValidListName(ByVal sNewValue As String) As Boolean
        'DESCRIPTION: Checks to see if the New Value being passed in is a Valid List name.
        'ARGUMENTS:   sNewValue     The New name being given to our List
        'RETURNS:     Boolean       If our New value is a Valid List Name

        Dim sNativeInfo As String = String.Empty
        Try
            IsValidListName = (sNewValue.Length > 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function AddList(ByVal oSymbolList As CSymbolList) As CSymbolList
        'DESCRIPTION: Adds the list being passed to our List collection
        'ARGUMENTS:   oSymbolList   The list being added to our collection
        'RETURNS:     CSymbolList   Returns our List

        Dim sNativeInfo As String = String.Empty
        Try
            Lists.AddList(oSymbolList)
            AddList = oSymbolList
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub AddStartListID(ByVal sListID As String)
        'DESCRIPTION: Adds the id being passed to our StartListIDs ArrayList
        'ARGUMENTS:   sListID   The ListID being added to our ArrayList

        Dim sNativeInfo As String = String.Empty
        Try
            StartListIDs.Add(sListID)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Function AddStartList(ByVal oSymbolList As CSymbolList) As Boolean
        'DESCRIPTION: Adds the list being passed to our Start Lists collection.
        'ARGUMENTS:   oSymbolList   The list being added to our start list collection
        'RETURNS:     Boolean       Whether or not our list passed was successfully added.

        Dim sNativeInfo As String = String.Empty
        Try
            ' A list already present returns False and is not added twice.
            If StartLists.Contains(oSymbolList) = True Then
                AddStartList = False
            Else
                ' moStartLists exists here because the StartLists call just above created it.
                moStartLists.AddList(oSymbolList)
                AddStartList = True
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Function DeleteStartList(ByVal oSymbolList As CSymbolList) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            DeleteStartList = StartLists.Remove(oSymbolList)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function AddStaticSymbol(ByVal sStaticSymbol As String) As Boolean
        'DESCRIPTION: Used to add our Static Symbol to our List
        'ARGUMENTS:   sStaticSymbol     The Static Symbol
        'RETURNS:     Boolean           Whether or not our Static Symbol was added.

        Dim sNativeInfo As String = String.Empty
        Try
            ' A duplicate returns False before SortedList.Add, which would throw ArgumentException
            ' on an existing key.
            For Each sStaticSym As String In StaticSymbols.Keys
                If sStaticSym = sStaticSymbol Then
                    AddStaticSymbol = False
                    Exit Function
                End If
            Next sStaticSym

            StaticSymbols.Add(sStaticSymbol, sStaticSymbol)
            AddStaticSymbol = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function DeleteStaticSymbol(ByVal sStaticSymbol As String) As Boolean
        'DESCRIPTION: Used to delete Static Symbol from our List
        'ARGUMENTS:   sStaticSymbol     The Static Symbol
        'RETURNS:     Boolean           Whether or not our Static Symbol was deleted.

        Dim sNativeInfo As String = String.Empty
        Try
            For Each sStaticSym As String In StaticSymbols.Keys
                If sStaticSym = sStaticSymbol Then
                    ' Leaving right after Remove stops the Keys enumeration from advancing over
                    ' the changed list, which would throw.
                    moStaticSymbols.Remove(sStaticSymbol)
                    DeleteStaticSymbol = True
                    Exit Function
                End If
            Next sStaticSym

            DeleteStaticSymbol = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetNumOfSymbols(ByRef nNumSymbols As Integer) As Boolean
        'API
        'DESCRIPTION:   Gets the number of Symbols that pass our Symbol List.
        'ARGUMENTS:     nNumSymbols     The Number of Symbols that pass our Symbol List.
        'REMARKS:       Use this method + the GetSymbols() method to grab all the Symbols
        '               which will correspond to our CSymbolList.List()

        Dim sNativeInfo As String = String.Empty
        Try
            ' Uses SQLText as stored, without the active-status filter SQLTextActive adds. Returns
            ' True only when at least one symbol is found.
            goDBCD.GetNumSymbolSQL(enuSymbolType.enuSymbolTypeStock, SQLText, True, nNumSymbols)
            GetNumOfSymbols = (nNumSymbols > 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


    Public Function GetSymbols(ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Integer) As Boolean
        'API
        'DESCRIPTION:   Fills an Array with the Symbols that pass our Symbol List.
        'ARGUMENTS:     atSymbols()         The Symbol Array to be filled
        '               nNumSymbols         An out value with the number of Symbols
        'RETURNS:       Boolean             Returns whether any symbols were found.

        Dim sNativeInfo As String = String.Empty
        Try
            goDBCD.GetSymbolListSQL("US", enuSymbolType.enuSymbolTypeStock, SQLText, True, atSymbols, nNumSymbols)
            GetSymbols = (nNumSymbols > 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetSymbolsUsedInVb60(ByRef atTSymbols() As tSymbol, ByRef nNumSymbols As Integer) As Boolean
        'DESCRIPTION: Called to grab the Symbols contained in our List.
        'ARGUMENTS:   atTSymbols()  The Symbol Array to be filled
        '             nNumSymbols   This contains the number of symbols that belong to our Symbol List.

        Dim sNativeInfo As String = String.Empty
        Dim atSymbols() As TypeSymbol
        Try
            Dim i As Integer
            goDBCD.GetSymbolListSQL("US", enuSymbolType.enuSymbolTypeStock, SQLText, True, atSymbols, nNumSymbols)
            ' The output array is sized from the returned array, not from nNumSymbols.
            ReDim atTSymbols(atSymbols.Length - 1)


            For i = 0 To atSymbols.Length - 1
                atTSymbols(i).nSymbolType = atSymbols(i).nType
                atTSymbols(i).sCountry = atSymbols(i).sCountry
                atTSymbols(i).sExchange = atSymbols(i).sExchange
                atTSymbols(i).sGroup = atSymbols(i).sGroup
                atTSymbols(i).sName = atSymbols(i).sName
                atTSymbols(i).sSector = atSymbols(i).sSector
                atTSymbols(i).sSubGroup = atSymbols(i).sSubGroup
                atTSymbols(i).sSymbol = atSymbols(i).sSymbol
            Next i
            GetSymbolsUsedInVb60 = (nNumSymbols > 0)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Bound fundamental fields come first; non-query lists then add their own short name. Example:
    ''' two bound fundamental rules on a non-query list return 3, the last entry being
    ''' ListShortName. With no field at all, asFields is left as passed and 0 is returned.
    ''' </summary>
    Public Function GetDBFieldsUsed(ByRef asFields() As String) As Integer
        'DESCRIPTION:   Called to get an array of fields that are used in this List's script.
        'ARGUMENTS:     asFields        The array of fieldnames which will be filled in.
        'RETURN:        Integer         The number of fields that were added to the array.

        Dim sNativeInfo As String = String.Empty
        Dim i As Integer, nNumCols As Integer
        Try
            Dim oRule As CCriteriaRule, sField As String

            For i = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules(i)
                If oRule.CriteriaRuleType <> enuCriteriaRuleType.enuBlank AndAlso _
                    oRule.CriteriaRuleType <> enuCriteriaRuleType.enuTechnicalFormula Then

                    sField = oRule.FieldShortName
                    If sField.Length <> 0 Then          ' Only interested in bound rules (not unbound ones)
                        ' The array grows by one slot per field, so its length always equals the
                        ' returned count.
                        ReDim Preserve asFields(nNumCols)
                        asFields(nNumCols) = sField
                        nNumCols += 1
                    End If
                End If
            Next i

            If Not IsQueryBased Then
                ' Since the List's short (calculation) name is built on the fly (LIST_' & ListID)
                ' we never store it as a rule field name. However, if this is a static list
                ' used in a formula, this field is required. So, we add it explicitely here: 
                ReDim Preserve asFields(nNumCols)
                asFields(nNumCols) = ListShortName
                nNumCols += 1
            End If

            GetDBFieldsUsed = nNumCols
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function Compile(ByRef sErrors As String) As Boolean
        'DESCRIPTION:   This function compiles the criteria rules of the symbol list class object, which
        '               can be used to evaluate each symbol to see if it matches the criteria.
        'ARGUMENTS:     sErrors as out string containing the errors occured while compiling criteria rules.
        'RETURNS:       TRUE if successfully compiles, otherwise FALSE.

        Dim sNativeInfo As String = String.Empty
        Try
            ' -1 matches no rule index, so every error is reported under its rule number. The
            ' current-rule result is discarded.
            Compile = Compile(sErrors, -1, False)   'No current rule - thus using -1
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function Compile(ByRef sErrors As String, ByVal nCurrentRuleIndex As Integer, ByRef bCurrentRuleFailed As Boolean) As Boolean
        'DESCRIPTION:   This function compiles the criteria rules of the symbol list class object, which
        '               can be used to evaluate each symbol to see if it matches the criteria.
        'ARGUMENTS:     sErrors as out string containing the errors occured while compiling criteria rules.
        '               nCurrentRuleIndex - which rule is currently being editted in the screen (if any - NOT in a batch)
        '               bCurrentRuleFailed  - was the current rule the cause of the compile errors
        'RETURNS:       TRUE if successfully compiles, otherwise FALSE.

        Dim sNativeInfo As String = String.Empty
        Try
            Dim bAllRulesSaved As Boolean, nRules As Integer, bDeletedAllFormulas As Boolean, sFormula As String

            bAllRulesSaved = True
            sErrors = ""

            'clear all lists in COmniscan script page for reloading
            goTechnicalScans.DeleteList(Me)

            For nRules = 0 To CriteriaRules.Count - 1
                Dim oRule As CCriteriaRule = CriteriaRules(nRules)

                If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse _
                    IsQuoteBasedRule(oRule) Then

                    ' Existing formula modules are cleared once per compile, and only when the
                    ' list has at least one technical or quote rule.
                    If Not bDeletedAllFormulas Then
                        'delete all technical formula lists from this list in .bas file
                        goTechnicalScans.DeleteAllTechnicalFormulaLists()
                        bDeletedAllFormulas = True
                    End If

                    'save technical formula to a cls file
                    If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula Then
                        sFormula = oRule.RuleText
                    Else
                        sFormula = BuildQuoteRuleFormula(oRule)
                    End If

                    ' The formula module is named ListFileName & "_" & (rule position + 1). The
                    ' position counts every rule, blank and fundamental ones included. Evaluate
                    ' opens CVBATechnicalFormula under the same name, and ReformatErrors matches
                    ' "FileName: <ListFileName>_<n>.TXT" with the same numbering. So reordering
                    ' rules, or renaming the list, between Compile and Evaluate points a rule at
                    ' another rule's module. Example: a formula in the third rule is saved as
                    ' <ListFileName>_3.
                    goTechnicalScans.SaveFormulaToVBAPath(Me.ListFileName, Me.ListFileName & "_" & (nRules + 1).ToString, sFormula)

                Else

                    If Not goFundamentalScans.ParseScript(oRule, sErrors) Then
                        'there are compile errors
                        bAllRulesSaved = False
                    End If
                End If

            Next nRules

            ' The technical compile runs only when at least one formula module was saved above.
            If bDeletedAllFormulas Then
                goTechnicalScans.Compile(ListFileName, sErrors)
            End If

            If sErrors.Length > 0 Then
                bCurrentRuleFailed = ReformatErrors(sErrors, nCurrentRuleIndex)
            End If

            ' Success is judged after ReformatErrors, which may empty sErrors.
            Compile = (sErrors.Length = 0) AndAlso bAllRulesSaved
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Rewrites sErrors into a report grouped by rule. Returns True when the rule at
    ''' nCurrentRuleIndex produced errors. Lines are matched by their "FileName:
    ''' &lt;ListFileName&gt;_&lt;n&gt;.TXT" prefix, n being the 1-based rule position Compile used.
    ''' </summary>
    Private Function ReformatErrors(ByRef sErrors As String, ByVal nCurrentRuleIndex As Integer) As Boolean
        Dim bCurrentRuleFailed As Boolean, j As Integer, i As Integer, sRuleErrors As String = "", asStrings() As String, sCurRuleErrors As String = "", sModuleName As String

        ' When ListFileName does not occur after the first character, sErrors is left as it is and
        ' False is returned, so the caller still sees those errors.
        If sErrors.IndexOf(ListFileName) < 1 Then
            Return False
        End If

        asStrings = Split(sErrors, vbCrLf)
        sErrors = ""

        For i = 0 To CriteriaRules.Count - 1
            sModuleName = "FileName: " & ListFileName() & "_" & CStr(i + 1) & ".TXT"
            ' Within this loop bCurrentRuleFailed means no header has been written yet for rule i.
            ' It is cleared once the header is added, so each rule's header appears once.
            bCurrentRuleFailed = True

            For j = 0 To asStrings.Length - 1
                ' The ".TXT" ending in sModuleName keeps rule 1 from matching the lines of rule 10
                ' or 11.
                If asStrings(j).StartsWith(sModuleName) Then

                    If nCurrentRuleIndex = i Then
                        If bCurrentRuleFailed Then
                            If sRuleErrors.Length > 0 Then sRuleErrors &= vbCrLf
                            sRuleErrors &= "The current Criteria Rule:" & vbCrLf
                            bCurrentRuleFailed = False
                        End If
                        ' The module prefix and its "; " are replaced by a tab. Example:
                        ' "FileName: X_2.TXT; Expected )" becomes a tab and "Expected )" under the
                        ' rule's header.
                        sRuleErrors &= asStrings(j).Replace(sModuleName & "; ", vbTab) & vbCrLf

                    Else
                        If bCurrentRuleFailed Then
                            If sCurRuleErrors.Length > 0 Then sCurRuleErrors &= vbCrLf
                            sCurRuleErrors &= String.Format("Criteria Rule #{0}:{1}", (i + 1).ToString(), vbCrLf)
                            bCurrentRuleFailed = False
                        End If
                        sCurRuleErrors &= asStrings(j).Replace(sModuleName & "; ", vbTab) & vbCrLf
                    End If
                End If
            Next j


        Next i

        If sRuleErrors.Length > 0 Or sCurRuleErrors.Length > 0 Then
            sErrors = "The following compile errors occured during calculation:" & vbCrLf & vbCrLf

            ' Errors of the rule being edited are listed before those of the other rules.
            If sRuleErrors.Length > 0 Then sErrors &= sRuleErrors
            If sCurRuleErrors.Length > 0 Then sErrors &= sCurRuleErrors

            If Not goIDE.GlobalCompiled AndAlso goIDE.GlobalErrorString.Length > 0 Then
                sErrors &= vbCrLf & vbCrLf & "The following are global compile errors that could be preventing the current List" & _
                vbCrLf & "from successfully compiling:" & vbCrLf & vbCrLf & goIDE.GlobalErrorString
            End If
        Else
            sErrors = ""
        End If


        sErrors = TL(sErrors)
        ' Only the current rule's errors decide the result, so with nCurrentRuleIndex -1 it is
        ' always False.
        Return sRuleErrors.Length > 0
    End Function

    Public ReadOnly Property IsAnalyzable() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IsAnalyzable = (mcBasedOn = "F" OrElse mcBasedOn = "D" OrElse mcBasedOn = "M")
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns True on every path that completes, including the early returns, whether or not any
    ''' symbol passed.
    ''' </summary>
    Public Function Evaluate() As Boolean
        'DESCRIPTION:   This function will evaluate which symbols pass through our SymbolList
        '               and saves the number of symbols that passed.
        'ARGUMENTS:     None
        'SCOPE:         Local

        Dim sNativeInfo As String = String.Empty
        Try
            Dim nNumOfSyms As Integer, hTimer As Long, sSQL As String
            Dim oList As CSymbolList, sShortname As String = Nothing, sTechFileName As String = Nothing

            ' Lists whose BasedOn is not F, D or M return True without touching counts or the
            ' databases.
            If Not IsAnalyzable Then Return True

            hTimer = Now.Ticks

            'Clear the current count in case the object is subsequently used (and recalculated) in place 
            'by a calling application.
            Me.mnPassedCount = 0

            'Get a special connection to this list's symbol database for use during evaluate
            Dim db As CClientDatabase = goDBCD.GetSymbolsDatabase("US", enuSymbolType.enuSymbolTypeStock)

            'Set the DBFilter for this List's DBFields to empty string - 0 value works
            goSymbolListManager.ResetListDBField(Me, True)

            ' ResetListDBField above must run before the UPDATEs below, so the list column ends at
            ' 1 only for symbols passing in this run.
            If IsQueryBased() Then
                If SQLText = "" Then
                    'Intentionally left blank - this is to avoid the brand new list with no conditions 
                    'wiping out the entire symbol database.
                Else
                    'Run the script against the SQL criteria to see if any symbols pass. This returns the 
                    'number of symbols that passed but not their actual names.

                    sSQL = "SELECT Count(Symbol) FROM [Symbols] WHERE " & SQLTextActive()

                    ' Only a count is taken here. No column is set for query-based lists, whose
                    ' membership is defined by SQLText itself.
                    mnPassedCount = CInt(db.ExecuteScalar(sSQL))

                End If

            Else
                For Each oRule As CCriteriaRule In CriteriaRules()
                    ' Rule counts are zeroed before any early return, so every path reports fresh
                    ' per-rule counts.
                    oRule.SymbolCount = 0
                Next

                ' With no start lists the method returns before TotalCount is written. The Lists
                ' row keeps its earlier value, while Count and every rule's SymbolCount are 0.
                If StartLists.Count = 0 Then Return True

                ' Quote-based fundamental rules count as technical formulas here. So a list with
                ' only a CLOSE range rule takes this symbol-by-symbol path.
                If ContainsTechnicalFormulas Then
                    Dim nSubStartTime As Long = Now.Ticks, nNumSyms As Integer, atSyms() As TypeSymbol, htSymbols As New SortedList(5000)
                    Dim htMismatch As New SortedList(5000), htResolved As New SortedList(2000), htResolutionChecked As New SortedList(300)
                    Dim scSymbols As New Collections.Specialized.StringCollection()

                    For Each oList In StartLists()
                        If oList.GetSymbols(atSyms, nNumSyms) Then
                            For i As Integer = 0 To nNumSyms - 1
                                ' Symbols are keyed by symbol text, so a symbol found in several
                                ' start lists is evaluated once. The TypeSymbol from the first
                                ' list is the one kept.
                                If Not htSymbols.Contains(atSyms(i).sSymbol) Then htSymbols.Add(atSyms(i).sSymbol, atSyms(i))
                            Next

                            ' Only start lists that returned symbols add their criteria to the
                            ' filter.
                            sTechFileName &= oList.SQLText & " OR "
                        End If
                    Next

                    ' Returning here skips the TotalCount update at the end, so the Lists row
                    ' keeps its earlier value while Count reads 0.
                    If htSymbols.Count = 0 Then Return True

                    nNumOfSyms = htSymbols.Count

                    ' Strip the trailing " OR ". This line is reached only when at least one start
                    ' list returned symbols, so the suffix is always there. Example: "[LIST_5] <>
                    ' 0" and "[LIST_7] <> 0" give "([LIST_5] <> 0 OR [LIST_7] <> 0)".
                    sTechFileName = "(" & sTechFileName.Remove(sTechFileName.Length - 4, 4) & ")"

                    For nRules As Integer = 0 To CriteriaRules.Count - 1
                        Dim oRule As CCriteriaRule = CriteriaRules(nRules)

                        If oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula OrElse _
                            IsQuoteBasedRule(oRule) Then

                            ' This name must match the one Compile saved the formula under:
                            ' ListFileName plus the 1-based rule position.
                            Dim oVBAFormula As VTVBA70.CVBATechnicalFormula = New VTVBA70.CVBATechnicalFormula(ListFileName & "_" & (nRules + 1).ToString)
                            Dim nSymbolCount As Integer = oRule.SymbolCount

                            scSymbols.Clear()
                            ' Cached results belong to one formula, so the cache is emptied for
                            ' each rule.
                            htResolutionChecked.Clear()

                            ' htSymbols shrinks after every technical rule, so each rule sees only
                            ' the survivors of all earlier rules, and SymbolCount is a running
                            ' count. Example: 500 start symbols; rule 1 passes 200; rule 2
                            ' evaluates only those 200 and passes 50; the counts are 200 and 50.
                            For Each oMainSymbol As TypeSymbol In htSymbols.Values
                                Dim bFormulaResult As Boolean
                                Dim oResolvedSymbol As TypeSymbol

                                If oRule.Symbol.Length <> 0 Then    'If the technical formula in this rule is not bound to a symbol then use the main symbol
                                    oResolvedSymbol = New TypeSymbol(oRule.Symbol)
                                    ' ResolveSpecialSymbol writes its ByRef result only on
                                    ' success. On failure oResolvedSymbol still holds the rule's
                                    ' symbol text for ResolveSymbol to try.
                                    If Not ResolveSpecialSymbol(oResolvedSymbol, oMainSymbol, oResolvedSymbol) Then

                                        If Not htResolutionChecked.Contains(oResolvedSymbol.sSymbol) Then
                                            If Not ResolveSymbol(oResolvedSymbol, oMainSymbol, oResolvedSymbol) Then
                                                ' An unresolvable symbol is blanked, which makes the
                                                ' formula run against the main symbol below.
                                                oResolvedSymbol.sSymbol = ""
                                            End If
                                        End If
                                    End If
                                Else
                                    ' A rule not bound to a symbol evaluates its formula against
                                    ' each main symbol itself.
                                    oResolvedSymbol.sSymbol = ""
                                End If


                                ' Symbols already recorded in htMismatch are skipped before any
                                ' result is counted. SortedList.Add on a key that is already
                                ' present would throw ArgumentException.
                                If htMismatch.Contains(oMainSymbol.sSymbol) Then Continue For

                                If oResolvedSymbol.sSymbol.Length <> 0 Then
                                    ' Main symbols that resolve to the same symbol (for example
                                    ' many stocks sharing one $SECTOR) evaluate the formula once.
                                    ' Later ones reuse the cached Boolean.
                                    If htResolutionChecked.Contains(oResolvedSymbol.sSymbol) Then
                                        bFormulaResult = DirectCast(htResolutionChecked.Item(oResolvedSymbol.sSymbol), Boolean)
                                    Else
                                        bFormulaResult = goTechnicalScans.Evaluate(oResolvedSymbol, oVBAFormula)
                                        htResolutionChecked.Add(oResolvedSymbol.sSymbol, bFormulaResult)
                                    End If
                                Else
                                    bFormulaResult = goTechnicalScans.Evaluate(oMainSymbol, oVBAFormula)
                                End If

                                If bFormulaResult Then
                                    nSymbolCount += 1
                                Else
                                    htMismatch.Add(oMainSymbol.sSymbol, oMainSymbol)
                                    scSymbols.Add(oMainSymbol.sSymbol)
                                End If
                            Next

                            ' Failed symbols are removed only after the loop. Removing from
                            ' htSymbols while its Values are being enumerated would throw
                            ' InvalidOperationException.
                            For i As Integer = 0 To scSymbols.Count - 1
                                htSymbols.Remove(scSymbols(i))
                            Next

                            oRule.SymbolCount = nSymbolCount


                            If oVBAFormula IsNot Nothing Then oVBAFormula.Dispose()

                        ElseIf oRule.CriteriaRuleType <> enuCriteriaRuleType.enuBlank Then

                            ' Fundamental rules in this branch go through Evaluate2 with the SQL
                            ' filter built so far. Appending each rule's SQLText afterwards makes
                            ' later fundamental rules filter on the earlier ones too.
                            goFundamentalScans.Evaluate2(sTechFileName, nNumOfSyms, oRule, htSymbols, htMismatch)
                            sTechFileName &= " AND (" & oRule.SQLText & ")"
                        End If
                    Next

                    TraceTiming(nSubStartTime, String.Format("{0}: EVALUATE ONLY took ", msListName))

                    mnPassedCount = htSymbols.Count                         'Number of symbols that matched our criteria is the number of keys

                    If mnPassedCount > 0 Then
                        Dim nSaveTime As Long = Now.Ticks, sMatchingSymbols As String = ""

                        For Each oMain As Object In htSymbols.Values
                            Dim oMainSymbol As TypeSymbol = CType(oMain, TypeSymbol)
                            sMatchingSymbols &= "'" & Replace(oMainSymbol.sSymbol, "'", "''") & "',"

                            ' Matches are written in batches. Once the IN list passes 4096
                            ' characters it is sent, which bounds each UPDATE statement. Single
                            ' quotes in a symbol are doubled, and the trailing comma is removed
                            ' first. Example: symbols AB and C'D give 'AB','C''D'.
                            If sMatchingSymbols.Length > 4096 Then
                                sMatchingSymbols = sMatchingSymbols.Remove(sMatchingSymbols.Length - 1, 1)
                                sSQL = "UPDATE [Symbols] SET [" & ListShortName & "] =1 " & "WHERE [Symbol] IN (" & sMatchingSymbols & ")"
                                db.ExecuteNonQuery(sSQL)
                                sMatchingSymbols = ""
                            End If
                        Next oMain

                        ' Send the last partial batch.
                        If sMatchingSymbols.Length > 0 Then
                            sMatchingSymbols = sMatchingSymbols.Remove(sMatchingSymbols.Length - 1, 1)
                            sSQL = "UPDATE [Symbols] SET [" & ListShortName & "] =1 " & "WHERE [Symbol] IN (" & sMatchingSymbols & ")"
                            db.ExecuteNonQuery(sSQL)
                        End If

                        TraceTiming(nSaveTime, String.Format("{0}: SAVE ONLY took ", msListName))
                    End If
                Else
                    'Create the filter for all the Lists that constitute this Static Symbol List
                    For Each oList In StartLists()
                        sTechFileName &= "(" & oList.SQLText & ") OR "
                    Next oList

                    ' Strip the trailing " OR ". StartLists is non-empty here because of the check
                    ' above, so the suffix is always present. Each list's criteria are already
                    ' wrapped in parentheses, so an OR inside one list cannot bind to its
                    ' neighbours.
                    sTechFileName = "(" & sTechFileName.Remove(sTechFileName.Length - 4, 4) & ")"

                    'Finally, add the acive symbol filter
                    sTechFileName = "(" & sTechFileName & " AND ([Status] = 'A'))"

                    If CriteriaRules.Count > 0 Then
                        For i As Integer = 0 To CriteriaRules.Count - 1
                            Dim oRule As CCriteriaRule = CriteriaRules(i)

                            If oRule.CriteriaRuleType <> enuCriteriaRuleType.enuBlank Then
                                ' sShortname starts as Nothing, which String.Format writes as
                                ' empty, so rules accumulate as " AND (r1) AND (r2)". Each rule's
                                ' count is the number of start symbols passing it and every
                                ' earlier rule. Example: the start filter passes 300, rule 1
                                ' leaves 120, rule 2 leaves 40; the counts are 120 and 40.
                                sShortname = String.Format("{0} AND ({1})", sShortname, oRule.SQLText)

                                sSQL = "SELECT Count(*) FROM [Symbols] WHERE (" & sTechFileName & ")" & sShortname
                                oRule.SymbolCount = CInt(db.ExecuteScalar(sSQL))
                            End If
                        Next

                    End If

                    ' Uses the same filter as the last rule count. The value Execute returns is
                    ' taken as the pass count.
                    sSQL = "UPDATE [Symbols] SET [" & ListShortName & "]=1 " & "WHERE (" & sTechFileName & ")" & sShortname

                    mnPassedCount = db.ExecuteNonQuery(sSQL)
                End If

            End If

            ' Every path that gets this far stores the count; the early returns above do not.
            ' ListID is concatenated unquoted, so it must hold numeric text.
            sSQL = "UPDATE [Lists] SET [TotalCount] =" & NumericToUS(mnPassedCount) & _
               " WHERE [ListID] = " & Me.ListID

            goSymbolListManager.DAOSystemLists.Execute(sSQL)

            TraceTiming(hTimer, String.Format("{0}: ENTIRE EVALUATION took ", msListName))

            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub SaveCount(ByVal nCount As Integer)

        Dim sNativeInfo As String = String.Empty
        Try
            mnPassedCount = nCount
            ' Same statement Evaluate uses; ListID is concatenated unquoted and must hold numeric
            ' text.
            Dim sSQL As String = "UPDATE [Lists] SET [TotalCount] =" & NumericToUS(mnPassedCount) & " WHERE [ListID] = " & Me.ListID
            goSymbolListManager.DAOSystemLists.Execute(sSQL)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the scalar properties and the sub-list tree. Criteria rules, start lists and static
    ''' symbols are not copied, and Symbols is the same DataTable instance.
    ''' </summary>
    Public Sub CopyTo(ByVal oList As CSymbolList, ByVal bAnalyzedOnly As Boolean)
        'DESCRIPTION: Copies the SymbolList property vaules
        'Arguments:   oList -- The list to copy to.
        '             bAnalyzedOnly -- Only copy the analyzed lists
        Dim sNativeInfo As String = String.Empty
        Try
            'copy own properties to the new list object

            With oList
                ' ListName goes through the validating setter, so an empty name is not copied.
                .ListName = msListName 'oSymbolList.ListName
                .ListID = msListID
                .FolderID = msFolderID
                .FolderLookupID = msFolderLookupID
                .ParentListID = msParentListID
                .Description = msDescription
                .Script = msScript
                .UpdateInterval = mnUpdateInterval
                .SQLText = msSQLText
                .IsDeletable = mbIsDeletable
                .IsEditable = mbIsEditable
                .IsViewable = mbIsViewable
                .IsAnalyzed = mbIsAnalyzed
                ' IsAnalyzed is copied first; copying IsAlwaysAnalyzed after it forces IsAnalyzed
                ' True whenever the source is always analyzed.
                .IsAlwaysAnalyzed = mbIsAlwaysAnalyzed
                .IsQueryBased = mbIsQueryBased
                .BasedOn = mcBasedOn
                .Periodicity = mnPeriodicity
                .Compression = mnCompression
                .ListType = mnListType
                .LastEdited = mdLastEdited
                .LastCalculated = mdLastCalculated
                .mnPassedCount = mnPassedCount
                .Template = msTemplate
                .Symbols = moSymbols
            End With

            'copy all of its children
            For Each oChildList As CSymbolList In Lists
                ' With bAnalyzedOnly a child is kept when it or any descendant is analyzed, so the
                ' path to an analyzed descendant survives. Children are copied recursively with
                ' the same flag.
                If bAnalyzedOnly Then
                    If oChildList.IsAnalyzed Then
                        GoTo AddList
                    ElseIf oChildList.IsAnyChildAnalyzed Then
                        GoTo AddList
                    Else
                        GoTo NextList
                    End If
                End If
AddList:
                Dim oNewList As CSymbolList = New CSymbolList(oChildList.ListName)     'Make default so we can set values easily.
                oChildList.CopyTo(oNewList, bAnalyzedOnly)
                oList.AddList(oNewList)
NextList:
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Sub GetLists(ByVal colLists As CSymbolListCollection, ByVal bAnalyzedOnly As Boolean, ByVal sBasedOn As String)
        'DESCRIPTION: Adds all the symbol lists that are under in the hierarchy of this
        '             objct to the collection passed in by the caller.
        'ARGUMENTS:   colLists -- The list collection added to by the function
        '             bAnalyzedOnly -- Whether to gather only analyzed lists'
        '             sBasedOn -- The classes the lists must be based on.

        Dim sNativeInfo As String = String.Empty
        Dim oList As CSymbolList
        Try
            ' Walks the tree in pre-order and visits children even when their parent is excluded.
            ' An empty sBasedOn accepts every list; the BasedOn test ignores case.
            For Each oList In Lists
                ' add a list object if it passes the test below
                If (Not bAnalyzedOnly OrElse oList.IsAnalyzed) AndAlso _
                    (sBasedOn = "" OrElse String.Compare(oList.BasedOn, sBasedOn, True) = 0) Then
                    colLists.AddList(oList)
                End If
                ' also, check its children lists if any
                oList.GetLists(colLists, bAnalyzedOnly, sBasedOn)
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Function FindListByID(ByVal sListID As String) As CSymbolList
        'DESCRIPTION: Searches the object's hierarchy to find the symbol list
        '             object with the given list identifier.
        'ARGUMENTS:   sListID -- the list identifier of the list to find.

        Dim sNativeInfo As String = String.Empty
        Try
            Dim oList As CSymbolList, oChildList As CSymbolList

            ' Searches only descendants, not this list itself. Depth-first: the first match wins,
            ' and a list's children are searched before its next sibling.
            For Each oList In Lists
                If oList.ListID = sListID Then
                    FindListByID = oList
                    Exit Function
                End If
                oChildList = oList.FindListByID(sListID)
                If Not oChildList Is Nothing Then
                    FindListByID = oChildList
                    Exit Function
                End If
            Next

            FindListByID = Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function FindListByIDForImport(ByVal sListID As String, ByVal sListName As String) As CSymbolList
        'DESCRIPTION: Searches the object's hierarchy to find the symbol list
        '             object with the given list identifier and List Name
        'ARGUMENTS:   sListID -- the list identifier of the list to find.

        Dim sNativeInfo As String = String.Empty
        Try
            Dim oList As CSymbolList, oChildList As CSymbolList

            For Each oList In Lists
                If oList.ListID = sListID AndAlso oList.ListName = sListName Then
                    FindListByIDForImport = oList
                    Exit Function
                End If
                ' Below the top level only the ID is compared, through FindListByID.
                oChildList = oList.FindListByID(sListID)
                If Not oChildList Is Nothing Then
                    FindListByIDForImport = oChildList
                    Exit Function
                End If
            Next

            FindListByIDForImport = Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function FindListByName(ByVal sListName As String) As CSymbolList
        'DESCRIPTION: Searches the entire tree structure of List Object to find a specific list object
        'ARGUMENTS:   sListName -- The list by what is being searched for

        Dim sNativeInfo As String = String.Empty
        Try
            Dim oList As CSymbolList, oChildList As CSymbolList

            For Each oList In Lists
                If oList.ListName = sListName Then
                    FindListByName = oList
                    Exit Function
                End If
                oChildList = oList.FindListByName(sListName)
                If Not oChildList Is Nothing Then
                    FindListByName = oChildList
                    Exit Function
                End If
            Next oList

            FindListByName = Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Sub SetDefaultProperties(ByVal nListType As enuListType)
        'DESCRIPITON: Takes in the list type of the list and sets the property value for that list type
        'ARGUMENTS:   nListType -- The list type that is being set to the property
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nListType
                Case enuListType.enuCustomList : SetDefaultCustomListProperties()
                ' Industry group lists get the system defaults, which set ListType to
                ' enuSystemList. Types not listed change nothing.
                Case enuListType.enuIndustryGroupList : SetDefaultSystemListProperties()
                Case enuListType.enuSystemList : SetDefaultSystemListProperties()
                Case enuListType.enuStaticSymbolList : SetDefaultStaticListProperties()
                Case enuListType.enuCustomGroup : SetDefaultGroupListProperties()
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Function ContainsAnyField(ByVal colFields As Collections.Specialized.StringCollection) As Boolean
        'DESCRIPTION: Determines whether any of the fields in the string collection are in this list's criteria.
        'ARGUMENTS:   colFields -- the list of fields.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sFirstLast As String

            For Each sFirstLast In colFields
                ' This is a plain case-insensitive substring test, so a name also matches longer
                ' field names that contain it: "Close" matches "[CloseAvg]". An empty SQLText
                ' never matches a non-empty name.
                If InStr(SQLTextActive, sFirstLast, vbTextCompare) > 0 Then
                    ContainsAnyField = True
                    Exit Function
                End If
            Next

            ContainsAnyField = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function ContainsTimeframe(ByVal nTimeframeFilter As enuTimeframeFilter, ByVal oTimeframe As CPeriod) As Boolean
        'DESCRIPTION: Determines whether any of this list's criteria are based on the given timeframe.
        'ARGUMENTS:   oTimeframe -- the timeframe to check.
        Dim sNativeInfo As String = String.Empty
        Try
            ' enuAll returns True even when the list has no rules.
            If nTimeframeFilter = enuTimeframeFilter.enuAll Then
                ContainsTimeframe = True
                Exit Function
            End If

            Dim i As Integer, oRule As CCriteriaRule

            For i = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules(i)
                Select Case nTimeframeFilter
                    Case enuTimeframeFilter.enuSpecific
                        If oRule.Timeframe.CompareTo(oTimeframe) = 0 Then
                            ContainsTimeframe = True
                            Exit Function
                        End If

                    ' End of day means any periodicity other than enuCompress or enuMinutes;
                    ' intraday means one of those two.
                    Case enuTimeframeFilter.enuAllEndOfDay
                        If (oRule.Timeframe.Periodicity <> enuPeriodicity.enuPeriodTicks AndAlso _
                            oRule.Timeframe.Periodicity <> enuPeriodicity.enuPeriodMinutes) Then
                            ContainsTimeframe = True
                            Exit Function
                        End If

                    Case enuTimeframeFilter.enuAllIntraday
                        If (oRule.Timeframe.Periodicity = enuPeriodicity.enuPeriodTicks OrElse _
                            oRule.Timeframe.Periodicity = enuPeriodicity.enuPeriodMinutes) Then
                            ContainsTimeframe = True
                            Exit Function
                        End If
                End Select
            Next

            ContainsTimeframe = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Function GetMinimumTimeframe() As CPeriod
        'DESCRIPTION: Returns the minimum timeframe that is one of this symbol list's timeframe rules.

        Dim sNativeInfo As String = String.Empty
        Try
            Dim i As Integer, oResult As CPeriod, oRule As CCriteriaRule
            oResult = New CPeriod
            ' -100 marks that no rule has been seen yet, so the first rule is taken as it is. With
            ' no rules the result keeps Periodicity -100.
            oResult.Periodicity = enuPeriodicity.enuPeriodInvalid
            For i = 0 To CriteriaRules.Count - 1
                oRule = CriteriaRules(i)
                If oResult.Periodicity = -100 OrElse oRule.Timeframe.CompareTo(oResult) < 0 Then
                    oResult.Periodicity = oRule.Timeframe.Periodicity
                    oResult.Compression = oRule.Timeframe.Compression
                End If
            Next

            GetMinimumTimeframe = oResult
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Private Sub SetDefaultCustomListProperties()
        'DESCRIPTION: Sets the list properties for our Custom List

        IsAnalyzed = True
        IsAlwaysAnalyzed = False
        IsEditable = True
        IsDeletable = True
        ' Not query based, so Evaluate builds this list from its start lists and criteria rules.
        IsQueryBased = False
        BasedOn = "M"
        IsViewable = True
        ListType = enuListType.enuCustomList
        Count = 0
        Description = ListName
        Script = ""
        UpdateInterval = 300
        ParentListID = ListID
        ' The criteria read the list column Evaluate sets to 1, so ListID must be assigned before
        ' this call.
        SQLText = String.Format("[{0}] <> 0", ListShortName)
    End Sub

    Private Sub SetDefaultSystemListProperties()
        'DESCRIPTION: Sets the list properties for our System List.

        IsAnalyzed = True                   'Last Run was successful
        IsAlwaysAnalyzed = False
        IsEditable = False                  'Not editable
        IsDeletable = False                 'Not deletable
        IsQueryBased = True                 'Query based on the db's field named as Shortname
        IsViewable = False                  'Not viewable
        BasedOn = "F"
        ListType = enuListType.enuSystemList
        Count = 0
        Description = ListName
        Script = ""
        UpdateInterval = 300
        ParentListID = ListID
        SQLText = String.Format("[{0}] <> 0", ListShortName)
    End Sub

    Private Sub SetDefaultDalrizaListProperties()
        'DESCRIPTION: Sets the list properties our System Lists'.

        IsAnalyzed = True
        IsAlwaysAnalyzed = False
        IsEditable = False
        IsDeletable = False
        IsQueryBased = False
        IsViewable = True
        BasedOn = "M"
        ListType = enuListType.enuSystemList
        Count = 0
        Description = ListName
        Script = ""
        UpdateInterval = 300
        ParentListID = ListID
        SQLText = String.Format("[{0}] <> 0", ListShortName)
    End Sub

    Private Sub SetDefaultStaticListProperties()
        'DESCRIPTION: Sets the list properties for our Static List

        IsAnalyzed = True
        ' Setting this True keeps IsAnalyzed True through any later assignment.
        IsAlwaysAnalyzed = True
        IsEditable = True
        IsDeletable = True
        IsQueryBased = True
        IsViewable = False
        BasedOn = "U"
        ListType = enuListType.enuStaticSymbolList
        Count = 0
        Description = ListName
        Script = ""
        UpdateInterval = 300
        ParentListID = ListID
        ' Matches symbols whose StaticLists text holds the ID between pipes. The pipes keep ID 4
        ' from matching 42.
        SQLText = String.Format("[StaticLists] Like '*|{0}|*'", SQLFixup(ListID))
    End Sub

    Private Sub SetDefaultGroupListProperties()
        'DESCRIPTION: Sets the list properties for our Group List

        IsAnalyzed = False      'We don't want to analyze this list
        IsAlwaysAnalyzed = False
        IsEditable = True       'So the user can change it to be analyzed
        IsDeletable = True      'Can be deleted
        IsQueryBased = False    'Not Query Based
        IsViewable = False      'It is not viewable
        BasedOn = "G"
        ListType = enuListType.enuCustomGroup
        Count = 0
        Description = ListName
        Script = ""
        UpdateInterval = 300
        ParentListID = ListID
        SQLText = String.Format("[StaticLists] Like '*|{0}|*'", SQLFixup(ListID))
    End Sub

    Private Function ResolveSymbol(ByVal tToResolve As TypeSymbol, ByVal tRefSymbol As TypeSymbol, ByRef tResolved As TypeSymbol) As Boolean
        'DESCRIPTION: Used to test whether a symbol string resolves to a symbol based on the given reference symbol.

        tResolved = tRefSymbol  'Copy general information

        Dim tOwner, tResult As tSymbol
        Dim tOTSymbol As tSymbol = tToResolve.ToOTSymbol
        tOwner = tRefSymbol.ToOTSymbol

        ' On failure tResolved already holds the copy of tRefSymbol. Evaluate blanks its symbol in
        ' that case.
        If Not goDPMgr.ResolveSymbol(tOTSymbol, tOwner, tResult) Then
            Return False
        End If

        tResolved.FromOTSymbol(tResult)
        If tResolved.nType = enuSymbolType.enuSymbolTypeIndex Or tResolved.nType = enuSymbolType.enuSymbolTypeBasketIndex Then
            tResolved.sSymbol = goGlobals.goLoadSave.VendorSymbol(tResolved.sSymbol, tResolved.sSymbol, tResolved.sSymbol, tResolved.nType)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Maps $INDEX, $SECTOR, $GROUP and $SUBGROUP (trimmed, case-insensitive) to a symbol taken
    ''' from the reference symbol. The other fields are copied from the reference symbol. For
    ''' anything else it returns False and leaves tResolved untouched.
    ''' </summary>
    Private Function ResolveSpecialSymbol(ByVal tToResolve As TypeSymbol, ByVal tRefSymbol As TypeSymbol, ByRef tResolved As TypeSymbol) As Boolean
        'DESCRIPTION: Used to test whether a symbol string resolves to special symbol.

        Dim bResolvedOK As Boolean = True
        Dim tspecial As TypeSymbol = tRefSymbol

        Select Case tToResolve.sSymbol.ToUpper.Trim

            Case "$INDEX"
                tspecial.nType = enuSymbolType.enuSymbolTypeIndex

                ' The $INDEX result depends only on the reference symbol's exchange. Exchanges not
                ' listed fail resolution.
                Select Case tRefSymbol.sExchange
                    Case "AMEX"
                        tspecial.sSymbol = "$XAX"
                    Case "NASDAQ", "NASDAQ-BB", "NASDAQ-OTC"
                        tspecial.sSymbol = "$COMPQ"
                    Case "NYSE"
                        tspecial.sSymbol = "$NYA"
                    Case Else
                        bResolvedOK = False
                End Select

            Case "$SECTOR"
                ' An empty sector, group or subgroup gives an empty symbol. Evaluate then treats
                ' the rule as unbound and evaluates the main symbol.
                tspecial.sSymbol = tRefSymbol.sSector
                tspecial.nType = enuSymbolType.enuSymbolTypeGroup

            Case "$GROUP"
                tspecial.sSymbol = tRefSymbol.sGroup
                tspecial.nType = enuSymbolType.enuSymbolTypeGroup

            Case "$SUBGROUP"
                tspecial.sSymbol = tRefSymbol.sSubGroup
                tspecial.nType = enuSymbolType.enuSymbolTypeGroup

            Case Else       'Tell whether it is a special symbol
                bResolvedOK = False

        End Select

        If bResolvedOK Then
            tResolved = tspecial
            Return True
        Else
            Return False
        End If
    End Function

    Private Function SetAttributeAtDatabase(ByVal sNewValue As String) As Boolean
        Return True
    End Function


    ''' <summary>
    ''' Only the three fundamental range rule types on CLOSE, HIGH, LOW, OPEN or VOLUME count as
    ''' quote rules. Every other rule returns False.
    ''' </summary>
    Public Function IsQuoteBasedRule(ByVal oRule As CCriteriaRule) As Boolean
        'DESCRIPTION: note that this method is moved from Alchemy32-formTechFormulaBuilder.bas
        'DESCRITPION: Returns whether or not the field being chosen is a Quote Field
        'ARGUMENTS:   [IN] oRule -- the rule whose field is checked.

        Dim sNativeInfo As String = String.Empty
        Try
            Dim nIndex As Integer
            Dim sField As String

            'We also need to check on the daily quote fields to convert over
            Dim asQuoteFields() As String = {"CLOSE", "HIGH", "LOW", "OPEN", "VOLUME"}

            'Figure out if it's a daily quote field
            If oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeBoth Or _
                oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeUpperOnly Or _
                oRule.CriteriaRuleType = enuCriteriaRuleType.enuFundamentalRangeLowerOnly Then

                ' Upper-casing makes the field match case-insensitive.
                sField = oRule.FieldShortName.ToUpper()
                ' Array.BinarySearch needs asQuoteFields in sorted order. The array is
                ' alphabetical, so a new field must be inserted in order or lookups can miss it.
                nIndex = Array.BinarySearch(asQuoteFields, sField)

                Return nIndex >= 0       'if field is one of the quote field names, then it is a Quote rule
            End If

            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Compile calls this only for rules IsQuoteBasedRule accepted, which are always range types.
    ''' </summary>
    Public Function BuildQuoteRuleFormula(ByVal oRule As CCriteriaRule) As String
        'DESCRITPION: Returns the correct formula for a quote based rule. Works for both technical scripts and normal fundamental scripts.
        'ARGUMENTS:   [IN] oRule -- the rule to build the formula from.
        'Remarks: Assumes with regards to the Range DB fields that the Upper should always be greater.
        '         Should only be used to retrieve the quote rule if the field does not have a special
        '         character sign in it. (I.E. SMA(CLOSE, 20) will not work.
        'RETURNS : The Technical Formula for the Quote Rule that was evaluated

        Dim adblRangeInfo As Double()
        Dim sNativeInfo As String = String.Empty
        Try
            Dim dblUpper As Double, dblLower As Double

            ' With percentages, UpperValue and LowerValue are mapped through the field's data
            ' points instead of being converted as numbers.
            If oRule.IsUsingPercentage Then

                With goSymbolListManager
                    .GetFieldDataPoints(adblRangeInfo, oRule.FieldShortName)

                    dblUpper = .GetDataPointValue(adblRangeInfo, oRule.UpperValue)
                    dblLower = .GetDataPointValue(adblRangeInfo, oRule.LowerValue)
                End With
            Else
                dblUpper = Convert.ToDouble(oRule.UpperValue)
                dblLower = Convert.ToDouble(oRule.LowerValue)
            End If

            Select Case oRule.CriteriaRuleType

                Case enuCriteriaRuleType.enuFundamentalRangeBoth
                    ' Example: field CLOSE, lower 10, upper 25 gives "CLOSE >= 10 And CLOSE <=
                    ' 25".
                    BuildQuoteRuleFormula = oRule.FieldShortName & " >= " & NumericToUS(dblLower) & _
                        " And " & oRule.FieldShortName & " <= " & NumericToUS(dblUpper)

                Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly
                    BuildQuoteRuleFormula = oRule.FieldShortName & " <= " & NumericToUS(dblUpper)

                Case enuCriteriaRuleType.enuFundamentalRangeLowerOnly
                    BuildQuoteRuleFormula = oRule.FieldShortName & " >= " & NumericToUS(dblLower)

                Case Else
                    ' This exception is handled below only when FilterNativeException accepts it.
                    ' Otherwise it reaches the caller.
                    Throw New System.ApplicationException("Can't build a technical formula for other criteria than fundamental range.")
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
