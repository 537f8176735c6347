Option Explicit On

Imports System.IO

''' <summary>
''' Reading of the binary records of orders and trade plans.
''' </summary>
Public NotInheritable Class CBinaryUtils

    ''' <summary>
    ''' Reads a length-prefixed string, as BinaryWriter.Write(String) stores it.
    ''' </summary>
    Public Shared Function StringFromBinary(ByVal oReader As BinaryReader) As String
        Return oReader.ReadString()
    End Function

End Class
