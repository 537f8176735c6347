Option Strict Off
Option Explicit On

Namespace Editor

    ''' <summary>
    ''' Describes a script-language function to the editor: its code in scripts, the ProgID of the
    ''' indicator it stands for (empty for none), its category, the default values of its
    ''' arguments, its display name, the price fields it reads ("O,H,L,C,V") and whether it gives
    ''' a long filter, a short filter, both or neither.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CProperty
        Inherits Attribute

        Public Enum enuLongsShorts
            [Long] = 0
            [Short] = 1
            Both = 2
            Neither = 3
            Floats = 4
            SharedOnly = 5
            DirectXOnly = 6
        End Enum

        Private msCode As String
        Private msProgID As String
        Private msCategory As String
        Private msDefaults As String
        Private msDisplayName As String
        Private msFields As String
        Private mnLongsShorts As enuLongsShorts

        Public Sub New(ByVal sCode As String, ByVal sProgID As String, ByVal sCategory As String, ByVal sDefaults As String, ByVal sDisplayName As String, ByVal sFields As String, ByVal nLongsShorts As enuLongsShorts)
            msCode = sCode
            msProgID = sProgID
            msCategory = sCategory
            msDefaults = sDefaults
            msDisplayName = sDisplayName
            msFields = sFields
            mnLongsShorts = nLongsShorts
        End Sub

        Public Sub New(ByVal sCode As String, ByVal sProgID As String, ByVal sCategory As String, ByVal sDefaults As String, ByVal sDisplayName As String, ByVal sFields As String)
            Me.New(sCode, sProgID, sCategory, sDefaults, sDisplayName, sFields, enuLongsShorts.Both)
        End Sub

    End Class

End Namespace
