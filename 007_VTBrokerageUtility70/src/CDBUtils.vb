Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports VTBase70

''' <summary>
''' Names and paths of the brokerage's databases and settings under the program's folder, and the
''' binary fields that hold orders and trade plans.
''' </summary>
Public NotInheritable Class CDBUtils

    ''' <summary>
    ''' The settings table of every database: CIni reads and writes its sections there.
    ''' </summary>
    Public Shared ReadOnly Property INITableName() As String
        Get
            Return "INI"
        End Get
    End Property

    ''' <summary>
    ''' The brokerage database, Brokerage.otd in the program's folder.
    ''' </summary>
    Public Shared ReadOnly Property BrokerageDBPath() As String
        Get
            Return VTUtility70.modAppUtils.AppPath & "\Brokerage.otd"
        End Get
    End Property

    ''' <summary>
    ''' The program's options database, VisualTrader.otd in the program's folder (the one the core
    ''' keeps its settings in).
    ''' </summary>
    Public Shared ReadOnly Property OTDBPath() As String
        Get
            Return VTUtility70.modAppUtils.AppPath & "\VisualTrader.otd"
        End Get
    End Property

    ''' <summary>
    ''' The database of the named profile, Profiles\&lt;name&gt;.otp in the program's folder.
    ''' </summary>
    Public Shared ReadOnly Property ProfileDBPath(ByVal sProfile As String) As String
        Get
            Return VTUtility70.modAppUtils.AppPath & "\Profiles\" & sProfile & ".otp"
        End Get
    End Property

    ''' <summary>
    ''' The web settings INI file, relative to the program's folder: callers prefix AppPath.
    ''' </summary>
    Public Shared ReadOnly Property WebINIPath() As String
        Get
            Return "\Web.ini"
        End Get
    End Property

    ''' <summary>
    ''' Reads the user's login, as entered under Help > Registration, from the Registration section
    ''' of the options database. Either value is "" when none is stored.
    ''' </summary>
    Public Shared Sub GetNSLogin(ByRef sUserID As String, ByRef sPassword As String)
        Dim sNativeInfo As String = String.Empty

        sUserID = String.Empty
        sPassword = String.Empty
        Try
            Using oIni As New VTUtility70.CIni(OTDBPath, INITableName)
                sUserID = oIni.LoadData("Registration", "UserID", String.Empty)
                sPassword = oIni.LoadData("Registration", "Password", String.Empty)
            End Using
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' A date as a database can keep it: to the whole second, and a date before the OLE base date
    ''' (an unset Date) as the base date itself.
    ''' </summary>
    Public Shared Function CleanDate(ByVal dDate As Date) As Date
        If dDate < #12/30/1899# Then
            Return #12/30/1899#
        End If
        Return New Date(dDate.Ticks - dDate.Ticks Mod TimeSpan.TicksPerSecond)
    End Function

    ''' <summary>
    ''' Stores the whole content of the stream in the binary field.
    ''' </summary>
    Public Shared Sub AppendBinaryData(ByVal oStream As MemoryStream, ByVal oField As DAO.Field)
        Dim sNativeInfo As String = String.Empty

        Try
            oField.Value = oStream.ToArray()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' A reader over the bytes of the binary field, or Nothing when the field is empty.
    ''' </summary>
    Public Shared Function ReadBinaryData(ByVal oField As DAO.Field) As BinaryReader
        Dim sNativeInfo As String = String.Empty

        Try
            Dim abyData() As Byte = TryCast(oField.Value, Byte())
            If abyData Is Nothing OrElse abyData.Length = 0 Then
                Return Nothing
            End If
            Return New BinaryReader(New MemoryStream(abyData))
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
        Return Nothing
    End Function

End Class
