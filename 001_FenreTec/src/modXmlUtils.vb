Option Strict On
Option Explicit On

Imports System.Xml

''' <summary>
''' Reading and writing the XML files of the data folder.
''' </summary>
Public Module modXmlUtils

    ''' <summary>
    ''' The text of the node or attribute sXPath selects under oNode (e.g. "@Symbol"); an empty
    ''' string when there is none.
    ''' </summary>
    Public Function GetXMLValue(ByVal oNode As XmlNode, ByVal sXPath As String) As String
        Dim oValue As XmlNode = Nothing

        If oNode IsNot Nothing Then oValue = oNode.SelectSingleNode(sXPath)
        If oValue Is Nothing Then Return String.Empty
        Return oValue.InnerText
    End Function

    ''' <summary>
    ''' Starts a new line indented by nLevel tabs.
    ''' </summary>
    Public Sub XMLNewLine(ByVal oWriter As XmlTextWriter, ByVal nLevel As Integer)
        oWriter.WriteWhitespace(vbCrLf & New String(ControlChars.Tab, nLevel))
    End Sub

End Module
