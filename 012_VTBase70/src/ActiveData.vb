' Defines the numeric codes for a market data connection: connection and server results, bit flags
' that select quote fields, the data type of a field, a currency-side indicator and a list of time
' zones. Each enum carries a Guid attribute, which gives it a fixed identity when the assembly is
' exposed to COM. The members are plain integers, so changing an existing value changes the
' meaning of any value already stored or exchanged as a number.
Option Strict Off
Option Explicit On

''' <summary>
''' Zero means success and every other code is negative, from -1 down to -75, so a result can be
''' tested with &lt; 0 instead of listing codes.
''' </summary>
<System.Runtime.InteropServices.Guid("AB8B494E-6720-4E00-8934-F71A3D0CADAC")> _
Public Enum enuErrorCode
    enuSuccess = 0
    enuErrorServerBusy = -1
    enuErrorTooManyConnections = -2
    enuErrorAlreadyConnected = -3
    enuErrorWrongUserName = -4
    enuErrorWrongPassword = -5
    enuErrorWrongUserNamePassword = -6
    enuErrorClosedByAdmin = -7
    enuErrorServerNotAvailable = -8
    enuErrorNotEntitled = -9
    enuErrorAddressChange = -10
    enuErrorNotEndOfDay = -11
    enuErrorNotConnected = -12
    enuErrorMemoryAlloc = -13
    enuErrorNotSupported = -14
    enuErrorNotInitialized = -15
    enuErrorInvalidParam = -16
    enuErrorInvalidHostAddress = -17
    enuErrorConnRefused = -18
    enuErrorWinsock = -19
    enuErrorProxy = -20
    enuErrorServerClosed = -21
    enuErrorTooManySymbols = -22
    enuErrorInvalidSymbol = -23
    enuErrorConnectTimeout = -24
    enuErrorLoginCancelledByUser = -25
    enuErrorInvalidProgID = -26
    enuErrorUnknown = -27
    enuErrorAccountViolation = -28
    enuErrorBadResponse = -29
    enuErrorBadData = -30
    enuErrorFatal = -31
    enuErrorComponentNotRegistered = -32
    enuErrorPasswordLockedTooManyLoginFailures = -33
    enuErrorPasswordExpired = -34
    enuErrorAccessDenied = -35
    enuErrorAPINotInstalled = -36
    enuErrorAPIInstallationCorrupted = -37
    enuErrorAPIIncorrectVersion = -38
    enuErrorUserWorkOffline = -39
    enuErrorAPIInstallationEnforced = -40
    enuErrorProgramaticDisconnect = -41
    enuErrorBadProductId = -42
    enuErrorSlaveRetryingConnection = -43
    enuErrorDisconnectedFromStreamingServer = -44
    enuErrorDisconnectedFromHistoryServer = -45
    enuErrorStreamingServerConnection = -46
    enuErrorHistoryServerConnection = -47
    enuErrorStreamingServerCRC = -48
    enuErrorHistoryServerCRC = -49
    enuErrorStreamingServerDropPacket = -50
    enuErrorHistoryServerDropPacket = -51
    enuErrorStreamingServerDataLen = -52
    enuErrorHistoryServerDataLen = -53
    enuErrorStreamingServerDropRequestOut = -54
    enuErrorHistoryServerDropRequestOut = -55
    enuErrorStreamingServerDropRequestIn = -56
    enuErrorHistoryServerDropRequestIn = -57
    enuErrorStreamingServerSlaveRetryConnection = -58
    enuErrorHistoryServerSlaveRetryConnection = -59
    enuErrorStreamingServerServerFull = -60
    ''' <summary>
    ''' The numbering jumps from -60 on the previous line to -70 here, so -61 through -69 are not
    ''' members, and a loop or range check over consecutive codes will meet values that have no
    ''' name.
    ''' </summary>
    enuErrorHistoryServerServerFull = -70
    enuErrorStreamingServerStackFull = -71
    enuErrorHistoryServerStackFull = -72
    enuErrorStreamingServerUnknown = -73
    enuErrorHistoryServerUnknown = -74
    enuErrorSetServerInsterestTimeout = -75
End Enum

''' <summary>
''' Each field is a single bit, from &amp;H1 up to &amp;H1000000, so a request mask is built with Or
''' and tested with And; for example, enuFieldOpen Or enuFieldLast is &amp;H9, and (mask And
''' enuFieldBid) &lt;&gt; 0 asks whether Bid is included.
''' </summary>
<System.Runtime.InteropServices.Guid("39EE6694-0A79-481A-ACF8-0B5959705573")> _
Public Enum enuField
    enuFieldOpen = &H1
    enuFieldHigh = &H2
    enuFieldLow = &H4
    enuFieldLast = &H8
    enuFieldPrevClose = &H10
    enuFieldBid = &H20
    enuFieldAsk = &H40
    enuFieldVolume = &H80
    enuFieldOpenInt = &H100
    enuFieldTradeSize = &H200
    enuFieldBidSize = &H400
    enuFieldAskSize = &H800
    enuFieldBidExchange = &H1000
    enuFieldAskExchange = &H2000
    enuFieldTradeTime = &H4000
    enuField52WeekHigh = &H8000
    enuField52WeekLow = &H10000
    enuFieldNet = &H20000
    enuFieldNetPct = &H40000
    enuFieldBidIndicator = &H80000
    enuFieldSymbolType = &H100000
    enuFieldExLast = &H200000
    enuFieldClose = &H400000
    enuFieldBidTime = &H800000
    enuFieldAskTime = &H1000000
    ''' <summary>
    ''' &amp;H7FFFFFFF sets all 31 low bits of a positive Integer, which covers all 25 defined flags
    ''' and more, so a test for any single flag against it succeeds.
    ''' </summary>
    enuFieldAll = &H7FFFFFFF
End Enum

<System.Runtime.InteropServices.Guid("A9DD0761-3546-44CD-A243-A13E5863A761")> _
Public Enum enuFieldType
    enuFieldTypeString = 0
    enuFieldTypeDate = 1
    enuFieldTypeBoolean = 2
    enuFieldTypeLong = 3
    enuFieldTypeSingle = 4
    enuFieldTypeDouble = 5
    enuFieldTypeBinary = 6
End Enum

''' <summary>
''' enuInvalid is 0, the value a variable of this type holds before it is assigned, so an unset
''' indicator reads as invalid rather than as a currency side.
''' </summary>
<System.Runtime.InteropServices.Guid("A2C1A004-EE06-4055-A2FA-2B42F6666021")> _
Public Enum enuGlobalCurrencyIndicator
    enuInvalid = 0
    enuGlobalCurrencyBase = 1
    enuGlobalCurrencyCounter = 2
    enuGlobalCurrencyNotPresent = 3
End Enum

<System.Runtime.InteropServices.Guid("3DE5265A-1447-4801-8FF7-AFE24AA0E4EF")> _
Public Enum enuNSTimeZone
    enuTZInvalid = -1
    ''' <summary>
    ''' enuTZFirst names enuTZSystem before that member's own line, which an enum allows, so it
    ''' resolves to 0.
    ''' </summary>
    enuTZFirst = enuTZSystem
    enuTZSystem = 0
    enuTZDateline = 1
    enuTZSamoa = 2
    enuTZHawaiian = 3
    enuTZAlaskan = 4
    enuTZPacific = 5
    enuTZMountain = 6
    enuTZUSArizona = 7
    enuTZCanadaCentral = 8
    enuTZCentral = 9
    enuTZMexico = 10
    enuTZCentralAmerica = 11
    enuTZEastern = 12
    enuTZSAPacific = 13
    enuTZUSIndiana = 14
    enuTZAtlantic = 15
    enuTZSAWestern = 16
    enuTZPacificSA = 17
    enuTZNewfoundland = 18
    enuTZESouthAmerica = 19
    enuTZSAEastern = 20
    enuTZGreenland = 21
    enuTZMidAtlantic = 22
    enuTZAzores = 23
    enuTZCapeVerde = 24
    enuTZGMT = 25
    enuTZGreenwich = 26
    enuTZCentralEurope = 27
    enuTZRomance = 28
    enuTZCentralEuropean = 29
    enuTZWEurope = 30
    enuTZWCentralAfrica = 31
    enuTZSouthAfrica = 32
    enuTZEEurope = 33
    enuTZGTB = 34
    enuTZIsrael = 35
    enuTZEgypt = 36
    enuTZFLE = 37
    enuTZEAfrica = 38
    enuTZRussian = 39
    enuTZIran = 40
    enuTZCaucasus = 41
    enuTZArab = 42
    enuTZArabian = 43
    enuTZArabic = 44
    enuTZAfghanistan = 45
    enuTZWestAsia = 46
    enuTZEkaterinburg = 47
    enuTZIndia = 48
    enuTZNepal = 49
    enuTZSriLanka = 50
    enuTZCentralAsia = 51
    enuTZNCentralAsia = 52
    enuTZMyanmar = 53
    enuTZSEAsia = 54
    enuTZNorthAsia = 55
    enuTZNorthAsiaEast = 56
    enuTZTaipei = 57
    enuTZWAustralia = 58
    enuTZChina = 59
    enuTZSingapore = 60
    enuTZTokyo = 61
    enuTZYakutsk = 62
    enuTZKorea = 63
    enuTZCenAustralia = 64
    enuTZAUSCentral = 65
    enuTZAUSEastern = 66
    enuTZWestPacific = 67
    enuTZVladivostok = 68
    enuTZTasmania = 69
    enuTZEAustralia = 70
    enuTZCentralPacific = 71
    enuTZFiji = 72
    enuTZNewZealand = 73
    enuTZTonga = 74
    ''' <summary>
    ''' enuTZLast aliases Tonga at 74, so a loop from enuTZFirst to enuTZLast visits 75 zones and
    ''' leaves out enuTZInvalid at -1; a zone added after Tonga needs enuTZLast moved to it.
    ''' </summary>
    enuTZLast = enuTZTonga
End Enum
