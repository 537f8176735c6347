Option Strict On

Imports VTBase70

''' <summary>
''' Holds one proxy configuration that is read-only from outside; the fields change only through the
''' constructor, Load or EditSettings, and Save and Load use the same INI key names.
''' </summary>
Public Class CProxySettings
    Private mbProxyEnabled As Boolean = False
    Private msProxyHost As String = ""
    Private mnProxyPort As Integer = 0
    Private mnProxyType As enuProxyType = enuProxyType.None
    Private msProxyLogin As String = ""
    Private msProxyPassword As String = ""

    ''' <summary>
    ''' The numeric values are what Save writes to the INI file, so renumbering them changes the
    ''' meaning of stored settings.
    ''' </summary>
    Public Enum enuProxyType As Integer
        None = 0
        Socks4 = 1
        Socks4a = 2
        Socks5 = 3
        HttpConnect = 4
        FtpSite = 5
        FtpUser = 6
        FtpOpen = 7

        ''' <summary>
        ''' Not a real type; it only bounds the loop in ProxyTypeFromString, where it produces the
        ''' Unknown text and never matches a display name.
        ''' </summary>
        MaxEnum = 8
    End Enum

    Public Sub New()
        Call MyBase.New()


    End Sub

    Public Sub New(ByVal bProxyEnabled As Boolean, ByVal sProxyHost As String, ByVal nProxyPort As Integer, _
                   ByVal nProxyType As enuProxyType, ByVal sProxyLogin As String, ByVal sProxyPassword As String)
        mbProxyEnabled = bProxyEnabled
        msProxyHost = sProxyHost
        mnProxyPort = nProxyPort
        mnProxyType = nProxyType
        msProxyLogin = sProxyLogin
        msProxyPassword = sProxyPassword
    End Sub

    ''' <summary>
    ''' Known types pass through TL; any other value returns untranslated text with its number, e.g.
    ''' 9 gives "Unknown proxytype(9)".
    ''' </summary>
    Public Shared Function ProxyTypeToString(ByVal nProxyType As enuProxyType) As String

        Select Case nProxyType
            Case enuProxyType.None : Return TL("None")
            Case enuProxyType.Socks4 : Return TL("Socks 4")
            Case enuProxyType.Socks4a : Return TL("Socks 4A")
            Case enuProxyType.Socks5 : Return TL("Socks 5")
            Case enuProxyType.HttpConnect : Return TL("HTTP Connect")
            Case enuProxyType.FtpSite : Return TL("FTP Site")
            Case enuProxyType.FtpUser : Return TL("FTP User")
            Case enuProxyType.FtpOpen : Return TL("FTP Open")
            Case Else : Return "Unknown proxytype(" & CStr(nProxyType) & ")"
        End Select

    End Function

    ''' <summary>
    ''' Compares the trimmed input, ignoring case, against whatever ProxyTypeToString returns, so it
    ''' matches only the names of the current translation; unmatched text gives None.
    ''' </summary>
    Public Shared Function ProxyTypeFromString(ByVal sProxyType As String) As enuProxyType
        Dim nProxyType As enuProxyType

        For nProxyType = enuProxyType.None To enuProxyType.MaxEnum
            If StrComp(ProxyTypeToString(nProxyType), sProxyType.Trim, CompareMethod.Text) = 0 Then Return nProxyType
        Next

        Return enuProxyType.None

    End Function

    Public ReadOnly Property ProxyEnabled() As Boolean
        Get
            Return mbProxyEnabled
        End Get
    End Property

    Public ReadOnly Property ProxyHost() As String
        Get
            Return msProxyHost
        End Get
    End Property

    Public ReadOnly Property ProxyPort() As Integer
        Get
            Return mnProxyPort
        End Get
    End Property


    Public ReadOnly Property ProxyType() As enuProxyType
        Get
            Return mnProxyType
        End Get
    End Property

    Public ReadOnly Property ProxyLogin() As String
        Get
            Return msProxyLogin
        End Get
    End Property

    Public ReadOnly Property ProxyPassword() As String
        Get
            Return msProxyPassword
        End Get
    End Property

    Public Sub Load(ByVal oIni As VTUtility70.CIni, ByVal sSection As String)
        ' Each LoadData default sets the returned type, so missing keys give disabled, an empty
        ' host, port 0 and None; the "ProxyPassWord" key spelling must stay the same as in Save.
        mbProxyEnabled = oIni.LoadData(sSection, "ProxyEnabled", False)
        msProxyHost = oIni.LoadData(sSection, "ProxyHost", "")
        mnProxyPort = oIni.LoadData(sSection, "ProxyPort", 0)
        ' The stored number is cast without a range check, so an out-of-range value is kept as an
        ' unnamed enum value.
        mnProxyType = CType(oIni.LoadData(sSection, "ProxyType", 0), enuProxyType)
        msProxyLogin = oIni.LoadData(sSection, "ProxyLogin", "")
        msProxyPassword = oIni.LoadData(sSection, "ProxyPassWord", "")
    End Sub

    Public Sub Save(ByVal oIni As VTUtility70.CIni, ByVal sSection As String)
        oIni.SaveData(sSection, "ProxyEnabled", mbProxyEnabled)
        oIni.SaveData(sSection, "ProxyHost", msProxyHost)
        oIni.SaveData(sSection, "ProxyPort", mnProxyPort)
        oIni.SaveData(sSection, "ProxyType", mnProxyType)
        oIni.SaveData(sSection, "ProxyLogin", msProxyLogin)
        oIni.SaveData(sSection, "ProxyPassWord", msProxyPassword)
    End Sub

    Public Sub EditSettings(ByVal oIni As VTUtility70.CIni, ByVal sSection As String)
        Using oProxySettings As New frmProxySettings

            oProxySettings.Initialize(mbProxyEnabled, msProxyHost, mnProxyPort, mnProxyType, msProxyLogin, msProxyPassword)
            If oProxySettings.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Values are read back and written to the INI only when the dialog returns OK;
                ' cancelling leaves both this object and the file unchanged.
                oProxySettings.GetValues(mbProxyEnabled, msProxyHost, mnProxyPort, mnProxyType, msProxyLogin, msProxyPassword)
                Call Save(oIni, sSection)
            End If
        End Using

    End Sub

End Class
