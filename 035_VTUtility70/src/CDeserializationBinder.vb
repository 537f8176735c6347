Imports System.Runtime.Serialization
Imports System.Reflection
Imports System.Text.RegularExpressions

''' <summary>
''' Redirects types saved by older library assemblies to the running VTUtility70 assembly when a
''' binary stream is deserialized.
''' </summary>
Friend NotInheritable Class CDeserializationBinder

    Inherits SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        Dim typeToDeserialize As Type = Nothing

        ' Generic type arguments carry their own assembly references inside typeName.
        typeName = Regex.Replace(typeName, "\[([^\[\],]+),\s*([^\[\]]+)\]", AddressOf RebindArgument)
        Rebind(assemblyName, typeName)

        'The following line of code returns the type.
        typeToDeserialize = Type.GetType(String.Format("{0}, {1}", _
            typeName, assemblyName))

        Return typeToDeserialize
    End Function 'BindToType

    Private Shared Function RebindArgument(ByVal m As Match) As String
        Dim argTypeName As String = m.Groups(1).Value
        Dim argAssemblyName As String = m.Groups(2).Value
        Rebind(argAssemblyName, argTypeName)
        Return "[" & argTypeName & ", " & argAssemblyName & "]"
    End Function

    Private Shared Sub Rebind(ByRef assemblyName As String, ByRef typeName As String)
        Dim sAssemblyName As String

        sAssemblyName = Assembly.GetExecutingAssembly().FullName

        ' VELVALIA types are rebound by swapping the first namespace part, e.g. "VELVALIA.CFoo"
        ' becomes "VTUtility70.CFoo"; typeName must contain a dot.
        If Not (assemblyName.ToUpper.StartsWith("VTUtility70".ToUpper)) AndAlso (assemblyName.ToUpper.StartsWith("VELVALIA".ToUpper)) Then
            assemblyName = sAssemblyName
            typeName = typeName.Substring(typeName.IndexOf("."))
            typeName = "VTUtility70" & typeName
        ElseIf assemblyName.ToUpper.StartsWith("VTUtility70".ToUpper) Then
            ' Any saved VTUtility70 version binds to the running version.
            assemblyName = sAssemblyName
        End If
    End Sub
End Class
