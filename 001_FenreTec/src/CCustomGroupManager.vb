Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTUtility70


''' <summary>
''' The three GUIDs are the class, interface and event IDs seen by COM callers. Changing them breaks
''' clients bound to the registered IDs.
''' </summary>
<Microsoft.VisualBasic.ComClass("5FB9E104-C714-4D1D-8AF0-90E959FEDFCB", "B11AD2CA-C223-4A2A-9F98-85C39D319EA7", "49052230-6081-42B8-93B8-9A3429615537")> _
Public Class CCustomGroupManager
    
    ''' <summary>
    ''' The constant is upper case, but the match in Load ignores case, so "a.txt" is loaded too.
    ''' </summary>
    Friend Const GROUP_EXTENSION As String = ".TXT"
    ''' <summary>
    ''' These fields are Shared, so the path and the defaults are common to every instance,
    ''' whichever one set them.
    ''' </summary>
    Friend Shared msPath As String
    Friend Shared msDefCountry As String
    Friend Shared msDefExchange As String
    Friend Shared mnDefSymbolType As VTBase70.enuSymbolType

    ''' <summary>
    ''' The collection is keyed by group symbol and belongs to this instance, unlike the Shared
    ''' fields above.
    ''' </summary>
    Private mcolGroups As CCustomGroupCollection
    ''' <summary>
    ''' Only a Load that reached the folder scan sets this True. Unload leaves it True, so after an
    ''' Unload the collection stays empty until Load or Refresh is called.
    ''' </summary>
    Private mbLoaded As Boolean


    '==============================================================
    ' DefaultCountry
    '
    ' Description: This property is implemented only to ensure
    '   backward compatibility in VT4. This module will not know
    '   anything about which country is the default for VT, only
    '   the symbol information passed in via AddSymbol can disclose
    '   this information.
    '==============================================================
    Public Property DefaultCountry() As String
        Get
            Dim strNatStack As String = ""

            Try

                DefaultCountry = msDefCountry

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
                ' This runs only for exceptions that FilterNativeException accepts. A When filter
                ' runs before the stack unwinds, and the text it leaves in strNatStack is appended
                ' to the log. Exceptions the filter rejects are not caught here and reach the
                ' caller.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
            End Try
        End Get

        Set(ByVal Value As String)

            msDefCountry = Value
        End Set
    End Property


    '==============================================================
    ' DefaultExchange
    '
    ' Description: This property is implemented only to ensure
    '   backward compatibility in VT4. This module will not know
    '   anything about which exchange is the default for VT, only
    '   the symbol information passed in via AddSymbol can disclose
    '   this information.
    '==============================================================
    Public Property DefaultExchange() As String
        Get
            Dim strNatStack As String = ""

            Try

                DefaultExchange = msDefExchange

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
            End Try
        End Get

        Set(ByVal Value As String)

            msDefExchange = Value
        End Set
    End Property


    '==============================================================
    ''' <summary>
    ''' Defines the symbol type that should be assumed when it is not
    ''' supplied when adding symbols.  Typically this is set by the
    ''' COM caller depending on the VT version that is being hosted.
    ''' </summary>
    ''' <remarks></remarks>
    '
    '==============================================================
    Public Property DefaultSymbolType() As VTBase70.enuSymbolType
        Get
            Dim strNatStack As String = ""

            Try

                DefaultSymbolType = mnDefSymbolType

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
            End Try
        End Get

        Set(ByVal Value As VTBase70.enuSymbolType)

            mnDefSymbolType = Value
        End Set
    End Property


    '==============================================================
    ' Groups
    '
    ' Description: Return the collection of custom groups.
    '==============================================================
    Public ReadOnly Property Groups() As CCustomGroupCollection
        Get
            Dim strNatStack As String = ""

            Try

                Call LoadOnDemand()

                Groups = mcolGroups

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
                ' When an exception is logged here, Groups returns Nothing.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
            End Try
        End Get
    End Property


    '==============================================================
    ' Initialize
    '
    ' Description: This will initialize this module.
    '--------------------------------------------------------------
    ' Parameters:
    '
    ' sPath             (I) - folder of the group files
    '==============================================================
    Public Sub Initialize(ByVal sPath As String)
        Dim strNatStack As String = ""

        Try

            ' create collection
            mcolGroups = New CCustomGroupCollection()

            ' Initialize must run before any other member, because mcolGroups is Nothing until the
            ' line above. msPath is Shared, so this sets the folder for every instance.
            msPath = sPath
            If Not System.IO.Directory.Exists(sPath) Then System.IO.Directory.CreateDirectory(sPath)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try

    End Sub


    '==============================================================
    ' Load
    '
    ' Description: Load all of the groups from the file system.
    '==============================================================
    Public Sub Load()
        Dim strNatStack As String = ""

        Try

            ' unload and reset any existing data
            Call Unload()

            Dim oDir As New DirectoryInfo(msPath)
            ' Leaving here keeps mbLoaded False, so the next LoadOnDemand scans the folder again.
            If Not oDir.Exists() Then

                ' if the directory doesn't exist there are no files either
                Exit Sub
            End If

            ' In .NET a search pattern with a three-letter extension also matches longer
            ' extensions that start with it, so "*.TXT" also returns "list.txt1". The check below
            ' drops such files and accepts any letter case.
            Dim afiGroups() As FileInfo = oDir.GetFiles("*" & GROUP_EXTENSION)

            ' check all of the groups and add them to the collection
            Dim nIdx As Integer
            For nIdx = 0 To afiGroups.Length - 1
                ' if it is a file with the proper extension then load it
                If String.Compare(afiGroups(nIdx).Extension, GROUP_EXTENSION, True) = 0 Then

                    Dim oGroup As New CCustomGroup()
                    oGroup.Initialize(afiGroups(nIdx).FullName)
                    oGroup.Load()
                    mcolGroups.Add(oGroup)
                End If
            Next

            ' This is set only after every file has loaded. If one group's Load throws, the
            ' partial collection stays and the flag stays False. The next Load clears the
            ' collection first, so no group is added twice.
            mbLoaded = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Sub


    '==============================================================
    ' Save
    '
    ' Description: Save all of the modified custom groups.
    '==============================================================
    Public Sub Save()
        Dim strNatStack As String = ""

        Try

            Dim oGroup As CCustomGroup
            Dim oEnum As IDictionaryEnumerator

            ' Save does not call LoadOnDemand, so before the first load the collection is empty
            ' and nothing is written. Every group in the collection is asked to save.
            oEnum = mcolGroups.GetEnumerator()

            Do While oEnum.MoveNext()
                oGroup = CType(oEnum.Current, CCustomGroup)
                oGroup.Save()
            Loop

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Sub


    '==============================================================
    ' Unload
    '
    ' Description: Unload the custom groups from memory.
    '==============================================================
    Public Sub Unload()
        Dim strNatStack As String = ""

        Try

            mcolGroups.Clear()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Sub


    '==============================================================
    ' Refresh
    '
    ' Description: This will reload the data from the file system.
    '==============================================================
    Public Sub Refresh()
        Dim strNatStack As String = ""

        Try

            ' Load calls Unload itself, so the collection is cleared twice on this path.
            Call Unload()
            Call Load()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Sub


    '==============================================================
    ' AddGroup
    '
    ' Description: Add a new custom group to the collection.
    '--------------------------------------------------------------
    ' Parameters:
    '
    ' sSymbol           (I) - symbol
    ' sName             (I) - name
    '--------------------------------------------------------------
    ' Returns: A new custom group.
    '==============================================================
    Public Function AddGroup(ByVal sSymbol As String, ByVal sName As String) As CCustomGroup
        Dim strNatStack As String = ""

        Try

            Call LoadOnDemand()

            Dim oGroup As New CCustomGroup
            oGroup.Initialize(sSymbol, sName)

            Call AddGroup(oGroup)

            AddGroup = oGroup

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            ' When an exception is logged here, the function returns Nothing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Function


    '==============================================================
    ' AddGroup
    '
    ' Description: Add an existing group to the collection.
    '--------------------------------------------------------------
    ' Parameters:
    '
    ' oGroup            (I) - object to add
    '==============================================================
    Public Sub AddGroup(ByVal oGroup As CCustomGroup)
        Dim strNatStack As String = ""

        Try

            ' Duplicates are judged by symbol only; a name already in use is not rejected here.
            If GroupExists(oGroup.Symbol) Then
                Throw New CException("Group already exists: " & oGroup.ToString())
            End If

            ' The group is saved before the Add, so a group whose file write throws never enters
            ' the collection.
            Call LoadOnDemand()

            ' save the group before adding it to the collection
            Call oGroup.Save()

            ' add it to the collection
            Call mcolGroups.Add(oGroup)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Sub


    '==============================================================
    ' RemoveGroup
    '
    ' Description: This will remove the designated custom group.
    '--------------------------------------------------------------
    ' Parameters:
    '
    ' sSymbol           (I) - symbol
    '==============================================================
    Public Sub RemoveGroup(ByVal sSymbol As String)
        Dim strNatStack As String = ""

        Try

            Call LoadOnDemand()

            ' The file is deleted before the entry is removed. If Delete throws, the Remove below
            ' is skipped and the group stays in memory.
            If mcolGroups.Contains(sSymbol) Then
                ' delete it from the system
                Call mcolGroups.Item(sSymbol).Delete()
            End If

            Call mcolGroups.Remove(sSymbol)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Sub


    '==============================================================
    ' RenameGroup
    '
    ' Description: Rename an existing group.
    '--------------------------------------------------------------
    ' Parameters:
    '
    ' sSymbol           (I) - symbol
    ' sNewName          (I) - new name
    '==============================================================
    Public Sub RenameGroup(ByVal sSymbol As String, ByVal sNewName As String)
        Dim strNatStack As String = ""

        Try

            Call LoadOnDemand()

            ' An unknown symbol is ignored without an error.
            If Not mcolGroups.Contains(sSymbol) Then Exit Sub

            Call mcolGroups.Item(sSymbol).Rename(sNewName)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Sub


    '==============================================================
    ' CreateGroup
    '
    ' Description: Create a new custom group.
    '--------------------------------------------------------------
    ' Returns: The new group.
    '==============================================================
    Public Function CreateGroup() As CCustomGroup
        Dim strNatStack As String = ""

        Try

            ' A count of 0 makes the loop run from 0 to -1, that is, no times, so the Nothing
            ' array is never read.
            CreateGroup = Me.CreateGroup(Nothing, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Function


    '==============================================================
    ' CreateGroup
    '
    ' Description: Create a new custom group.
    '--------------------------------------------------------------
    ' Parameters:
    '
    ' aoSymbols         (I/O) - array of symbols
    ' nNumSymbols       (I/O) - number of symbols
    '--------------------------------------------------------------
    ' Return: A new custom group.
    '==============================================================
    Public Function CreateGroup(ByRef aoSymbols() As CNSSymbol, ByVal nNumSymbols As Integer) As CCustomGroup
        Dim strNatStack As String = ""

        Try

            Call LoadOnDemand()

            Dim nIdx As Integer
            Dim oGroup As CCustomGroup
            Dim oSettings As New frmCustomGroupSettings()
            Using oSettings

                oSettings.Initialize(Me)
                If oSettings.ShowDialog() <> DialogResult.OK Then
                    oSettings.Close()
                    ' Cancelling returns Nothing and creates no group.
                    Return Nothing
                End If

                oGroup = New CCustomGroup()
                ' The dialog values are read inside the block, before End Using disposes the form.
                ' Using also disposes it on the early Return.
                oGroup.Initialize(oSettings.GroupSymbol, oSettings.GroupName)
            End Using

            ' if there are symbols add them to the group
            For nIdx = 0 To nNumSymbols - 1
                ' nNumSymbols must not exceed the array length; with 3 symbols, indexes 0 to 2 are
                ' read. The symbols go in before AddGroup, so its Save writes them.
                Call oGroup.AddSymbol(aoSymbols(nIdx))
            Next

            Call AddGroup(oGroup)

            CreateGroup = oGroup

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Function


    '==============================================================
    ' DuplicateGroup
    '
    ' Description: This function will duplicate a group.
    '--------------------------------------------------------------
    ' Parameters:
    '
    ' sSymbol           (I) - symbol
    '--------------------------------------------------------------
    ' Return: New custom group.
    '==============================================================
    Public Function DuplicateGroup(ByVal sSymbol As String) As CCustomGroup
        Dim strNatStack As String = ""

        Try

            Call LoadOnDemand()

            ' For an unknown symbol this returns Nothing without showing the dialog.
            If Not GroupExists(sSymbol) Then Return Nothing

            Dim oGroup As CCustomGroup = Groups.Item(sSymbol)

            Dim oSettings As New frmCustomGroupSettings()
            Dim oNewGroup As CCustomGroup
            Using oSettings

                Dim aoSymbols() As CNSSymbol = Nothing

                oSettings.Initialize(Me)
                ' Cancelling returns Nothing, and Using still disposes the form.
                If oSettings.ShowDialog() <> DialogResult.OK Then Return Nothing

                oNewGroup = New CCustomGroup()
                oNewGroup.Initialize(oSettings.GroupSymbol, oSettings.GroupName)

                ' get the symbols
                oGroup.GetSymbols(aoSymbols)

                ' aoSymbols starts as Nothing, and For Each over Nothing throws
                ' NullReferenceException, so this loop relies on GetSymbols assigning an array,
                ' even an empty one.
                For Each oSymbol As CNSSymbol In aoSymbols
                    ' copy all of the symbols to the new group
                    Call oNewGroup.AddSymbol(oSymbol)
                Next
            End Using

            Call AddGroup(oNewGroup)

            DuplicateGroup = oNewGroup

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Function


    '==============================================================
    ' GroupExists
    '
    ' Description: Returns true if the group already exists.
    '--------------------------------------------------------------
    ' Parameters:
    '
    ' sSymbol           (I) - symbol
    '--------------------------------------------------------------
    ' Returns: True if the group already exists.
    '==============================================================
    Public Function GroupExists(ByVal sSymbol As String) As Boolean
        Dim strNatStack As String = ""

        Try

            Call LoadOnDemand()

            GroupExists = mcolGroups.ContainsSymbol(sSymbol)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            ' When an exception is logged here, GroupExists returns False, the same answer as for
            ' an unknown symbol.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Function


    '==============================================================
    ' GroupNameExists
    '
    ' Description: Returns true if the group name already exists.
    '--------------------------------------------------------------
    ' Parameters:
    '
    ' sName             (I) - name
    '--------------------------------------------------------------
    ' Returns: True if the group name already exists.
    '==============================================================
    Public Function GroupNameExists(ByVal sName As String) As Boolean
        Dim strNatStack As String = ""

        Try

            Call LoadOnDemand()

            GroupNameExists = mcolGroups.ContainsName(sName)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNatStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNatStack, False)
        End Try
    End Function


    '==============================================================
    ' LoadOnDemand
    '
    ' Description: Some methods when called will actually try to
    '   access the data.  This method will avoid reloading it.
    '==============================================================
    Private Sub LoadOnDemand()
        ' This loads only while mbLoaded is False; see Load for when the flag is set.
        If Not mbLoaded Then Call Load()
    End Sub

End Class
