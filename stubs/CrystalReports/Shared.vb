' A stand-in for Crystal Reports' shared types (CrystalDecisions.Shared), which cannot be had here:
' parameters with their current values, the sort direction, and the types the program names.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

Namespace [Shared]

    Public Enum SortDirection
        AscendingOrder
        DescendingOrder
    End Enum

    Public Interface IParameterField
        ReadOnly Property Name() As String
    End Interface

    Public Class ParameterField
        Implements IParameterField

        Private msName As String = String.Empty
        Private ReadOnly moCurrentValues As New ParameterValues

        Public Property Name() As String
            Get
                Return msName
            End Get
            Set(ByVal value As String)
                msName = value
            End Set
        End Property

        Private ReadOnly Property IParameterField_Name() As String Implements IParameterField.Name
            Get
                Return msName
            End Get
        End Property

        Public ReadOnly Property CurrentValues() As ParameterValues
            Get
                Return moCurrentValues
            End Get
        End Property

    End Class

    Public Class ParameterFields
        Inherits List(Of ParameterField)

        Friend Overloads Function Find(ByVal sName As String) As ParameterField
            Return MyBase.Find(Function(oField) String.Equals(oField.Name, sName, StringComparison.OrdinalIgnoreCase))
        End Function

    End Class

    ''' <summary>
    ''' A parameter's values; setting a value (or a list of them) replaces what was there.
    ''' </summary>
    Public Class ParameterValues
        Inherits List(Of Object)

        Friend Sub [Set](ByVal oValue As Object)
            If oValue Is Me Then Exit Sub
            Clear()
            If TypeOf oValue Is ParameterValues Then
                AddRange(DirectCast(oValue, ParameterValues))
            Else
                Add(oValue)
            End If
        End Sub

    End Class

    Public Class ExportOptions
    End Class

    Public Class RequestContext
    End Class

End Namespace
