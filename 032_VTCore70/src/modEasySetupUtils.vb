' Writes a line break to an XmlTextWriter, plus three spaces per indent level when the level is
' positive; for example, nIndent 2 gives CRLF followed by six spaces.
Option Strict Off
Option Explicit On

Imports System.Xml

Module modEasySetupUtils
    Public Sub XMLNewLine(ByVal xmlFile As XmlTextWriter, ByVal nIndent As Integer)

        If nIndent > 0 Then
            xmlFile.WriteWhitespace(vbCrLf & New String(" "c, 3 * nIndent))
        Else
            xmlFile.WriteWhitespace(vbCrLf)
        End If

    End Sub

End Module
