Option Strict On
Option Explicit On

Imports System.IO
Imports VTBase70

''' <summary>
''' A custom group: its symbol, its name and its symbols, kept in the text file
''' &lt;groups folder&gt;\&lt;symbol&gt;.TXT. The first line of the file is the name; every further line
''' is one symbol as "Symbol,Country,Exchange,Type" (Type the enuSymbolType number); a symbol line
''' that leaves out the country, exchange or type takes the group manager's defaults. The members
''' pass file errors on to the manager, which logs them.
''' </summary>
<Microsoft.VisualBasic.ComClass(CCustomGroupClassId, CCustomGroupInterfaceId, CCustomGroupEventID)> _
Public Class CCustomGroup

    Private msFileName As String
    Private msSymbol As String
    Private msName As String
    Private ReadOnly mcolSymbols As New Generic.List(Of CNSSymbol)
    ''' <summary>
    ''' True while the group holds changes that its file does not.
    ''' </summary>
    Private mbChanged As Boolean

    Public ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    ''' <summary>
    ''' The group of the file sFileName, whose name is the group's symbol; Load reads it.
    ''' </summary>
    Public Sub Initialize(ByVal sFileName As String)
        msFileName = sFileName
        msSymbol = Path.GetFileNameWithoutExtension(sFileName)
        msName = msSymbol
        mcolSymbols.Clear()
        mbChanged = False
    End Sub

    ''' <summary>
    ''' A new, empty group in the manager's folder.
    ''' </summary>
    Public Sub Initialize(ByVal sSymbol As String, ByVal sName As String)
        msFileName = Path.Combine(CCustomGroupManager.msPath, sSymbol & CCustomGroupManager.GROUP_EXTENSION)
        msSymbol = sSymbol
        msName = sName
        mcolSymbols.Clear()
        mbChanged = True
    End Sub

    Public Sub Load()
        Dim asLines() As String = File.ReadAllLines(msFileName)

        mcolSymbols.Clear()
        If asLines.Length > 0 AndAlso asLines(0).Trim.Length > 0 Then msName = asLines(0).Trim
        For nIdx As Integer = 1 To asLines.Length - 1
            Dim asField() As String = asLines(nIdx).Split(","c)
            If asField(0).Trim.Length = 0 Then Continue For

            Dim oSymbol As New CNSSymbol
            oSymbol.Symbol = asField(0).Trim
            oSymbol.Country = If(asField.Length > 1 AndAlso asField(1).Trim.Length > 0, asField(1).Trim, CCustomGroupManager.msDefCountry)
            oSymbol.Exchange = If(asField.Length > 2 AndAlso asField(2).Trim.Length > 0, asField(2).Trim, CCustomGroupManager.msDefExchange)
            oSymbol.SymbolType = If(asField.Length > 3 AndAlso IsNumeric(asField(3)), CType(CInt(asField(3)), enuSymbolType), CCustomGroupManager.mnDefSymbolType)
            mcolSymbols.Add(oSymbol)
        Next nIdx
        mbChanged = False
    End Sub

    ''' <summary>
    ''' Writes the file when the group has changed since it was read or written.
    ''' </summary>
    Public Sub Save()
        If Not mbChanged Then Exit Sub

        Using oWriter As New StreamWriter(msFileName, False)
            oWriter.WriteLine(msName)
            For Each oSymbol As CNSSymbol In mcolSymbols
                oWriter.WriteLine(String.Join(",", oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, CInt(oSymbol.SymbolType).ToString()))
            Next oSymbol
        End Using
        mbChanged = False
    End Sub

    Public Sub Delete()
        File.Delete(msFileName)
    End Sub

    ''' <summary>
    ''' Gives the group the name sNewName, in its file too; the symbol and the file name stay.
    ''' </summary>
    Public Sub Rename(ByVal sNewName As String)
        msName = sNewName
        mbChanged = True
        Save()
    End Sub

    Public Sub AddSymbol(ByVal oSymbol As CNSSymbol)
        mcolSymbols.Add(oSymbol)
        mbChanged = True
    End Sub

    ''' <summary>
    ''' The group's symbols; an empty array when it has none.
    ''' </summary>
    Public Sub GetSymbols(ByRef aoSymbols() As CNSSymbol)
        aoSymbols = mcolSymbols.ToArray()
    End Sub

    Public Overrides Function ToString() As String
        Return msSymbol & " (" & msName & ")"
    End Function

End Class
