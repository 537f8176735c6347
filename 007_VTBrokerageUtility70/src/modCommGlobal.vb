Partial Public Module modCommGlobal

    ''
    ' Enumerates types of messages.
    Public Enum enuCommData As Byte
        enuError = 1            ' Error message.
        enuLogin                ' Login message.
        enuLoginStats           ' LoginStats message.
        enuLogout               ' Logout message.
        enuRegisterSrv          ' RegisterSrv - Message sent by distributions servers to register.
        enuRegisterSrvResp      ' RegisterSrvResp - Response to RegisterServer.
        enuUnregisterSrv        ' UnregisterSrv - Message sent by distributions servers to unregister.
        enuSrvReport            ' SrvReport - Distribution server sends reports to Network Server about its status.
        enuTimeUpdate           ' TimeUpdate - Displays time on remote connectivity test dialog.
        enuFileBegin            ' Message indicating a start of a file sending transaction.
        enuFilePacket           ' Message containing a file data.
        enuFileEnd              ' Message indicating an end of a file sending transaction.
        enuUser                 ' User message
    End Enum

    ''
    ' Enumerates data elements for Error messages.
    Public Enum enuError As Byte      ' Error class.
        enuNumber = 1           ' Error number.
        enuDescription          ' Error description.
    End Enum

    ''
    '  Enumerates data elements for Login messages
    Public Enum enuLogin As Byte
        enuUser = 1                 ' Username
        enuPassword                 ' Password.
        enuProduct                  ' Product requested.
        enuProductVersion           ' Product version.
        enuProtocolVersion          ' Protocol version
        enuLibVersion               ' Library version
        enuService                  ' Service requested.
        enuCookie                   ' Session cookie.
        enuListDistrServers         ' List of distribution servers.
        enuListDistrCookies         ' List of distribution cookies.
        enuListDistrPorts           ' List of distribution ports.
        enuDistrSrvCookie           ' Random cookie for distribution servers
        enuReserved3                ' Reserved3 - No longer used
        enuReserved4                ' Reserved4 - No longer used
        enuMessageTitle             ' Admin message title
        enuMessageId                ' Admin message Id
        enuMessageText              ' Admin message text
        enuDisplayMessage           ' Show the admin message flag (0,1)
        enuMessageFrequency         ' from enum enuMessageFrequency
        enuStatus                   ' Status from enum enuStatus
        enuEODMode                  ' from enum enuEODMode
        enuOSVersion                ' OS Version info
        enuComputerId               ' Computer ID
        enuEntitlements
        enuUpdSrvCookie             ' Update server cookie
        enuListRTScanServers        ' List of RTScan servers (distribution servers)
        enuListRTScanCookies        ' Related list of cookies
        enuListRTScanPorts          ' Related list of ports
        enuCustomerNumber
    End Enum

    ''
    '  Enumerates data elements for LoginStats messages
    Public Enum enuLoginStats As Byte
        enuCookie = 1                   ' Cookie
        enuAdminMessageDispalyed
    End Enum

    ''
    '  Enumerates data elements for Logout message.
    Public Enum enuLogout As Byte
        enuCookie = 1           ' Session cookie.
    End Enum

    ''
    '  Enum data elements for enuFileBegin messages
    Public Enum enuFileBegin As Byte
        enuFileName = 1                 ' Name of the file.
        enuFileLen                      ' length of the file.
        enuZipped                       ' Is the file zipped.
        enuPacketLen                    ' Length of packets.
    End Enum

    ''
    ' Enumerates data elements for enuFilePacket message.
    Public Enum enuFilePacket As Byte
        enuPacketNo = 1                 ' Packet number.
        enuPacketLen                    ' Packet length.
        enuFileOffset                   ' Offset in the file.
        enuData                         ' File Data.
    End Enum

    ''
    ' Enumerates data elemetns for enuFileEnd messages.
    Public Enum enuFileEnd As Byte
        enuFileName = 1                 ' Name of the file.
        enuNumPackets                   ' Number of packets.
    End Enum

    ''
    ' Enumerates data elements for File UnRegisterServer message
    Public Enum enuRegUnregSrv As Byte
        enuId = 1                   ' Server Id
        enuType                     ' Server type
        enuAddress                  ' Server address
        enuHostName                 ' Server host name
        enuPorts                    ' Server ports, unused since ZGW
        enuFirstSymbol              ' Server first symbol handled, unused since ZGW
        enuLastSymbol               ' Server last symbol handled, unused since ZGW
        enuCookie                   ' Server cookie(reused between register and unregister messages)
    End Enum

    Public Enum enuRegisterSrvResp As Byte
        enuServerId = 1             ' Server Id
        enuCookie                   ' Distr cookie
        enuStatus                   ' DistSrv status
    End Enum

    Public Enum enuSrvReport As Byte
        enuServerId = 1             ' Server Id
        enuServerType               ' Server type
        enuNumClients               ' Number of clients currently connected
        enuNumSymbols               ' Number of symbols currently handled
        enuProcessorLoad            ' Processor load
        enuDiskFree                 ' Amount of free space on disk
        enuMemoryFree               ' Amount of free physical memory in percent
        enuPreferedFactor           ' Ranking of servers avg throughput/num clients, for Symbols just add Num symbols
    End Enum

    Public Enum enuMessageFrequency As Byte
        enuOnce = 1
        enuAlways
        enuDaily
        enuWeekly
    End Enum

    Public Enum enuTimeUpdate As Byte
        enuTime = 1
    End Enum

End Module
