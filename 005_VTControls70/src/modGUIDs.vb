''' <summary>
''' Each entry is a class, interface and event ID triple, which is the shape the ComClass attribute
''' takes. CVTControlsLib passes its own triple this way. Changing any value changes the COM
''' identity that already registered clients look up, so those clients must be registered again.
''' </summary>
Module modGUIDs
    'control button
    Friend Const CControlButtonClassID As String = "00ACFF51-3D6F-413b-9260-3B3394992837"
    ''' <summary>
    ''' The interface ID is the IID that COM clients see for the class interface ComClass builds
    ''' from the control's public members. It is kept apart from the class ID above, though both
    ''' belong to the same control.
    ''' </summary>
    Friend Const CControlButtonInterfaceID As String = "ED6FD3D0-4E00-4835-958B-7EE0A3B26FB2"
    ''' <summary>
    ''' The event ID names the outgoing interface that COM clients connect to in order to receive
    ''' the control's events.
    ''' </summary>
    Friend Const CControlButtonEventID As String = "9EDAF5D9-752A-47ed-A235-9484561F197F"
    'control checkbox
    Friend Const CControlCheckboxClassID As String = "AC7DCF20-B118-457d-97D0-764FB0494709"
    ''' <summary>
    ''' Hex digits mix upper and lower case, as in "413b". GUID parsing ignores case, so the casing
    ''' carries no meaning and need not match anywhere else.
    ''' </summary>
    Friend Const CControlCheckboxInterfaceID As String = "F1D91571-CC3A-4211-93AF-5A8FB8FB3DC0"
    Friend Const CControlCheckboxEventID As String = "845633F2-9DF0-42f0-A523-46A65BEBD5E8"
    'control clock
    Friend Const CControlClockClassID As String = "22B299F5-7DBF-4a49-9B12-564532AAF5BB"
    Friend Const CControlClockInterfaceID As String = "C427F7D0-C7C6-482f-975A-EBD623FE5725"
    ''' <summary>
    ''' The strings carry no braces, the plain form the ComClass constructor accepts for each of its
    ''' three arguments.
    ''' </summary>
    Friend Const CControlClockEventID As String = "7CC80993-895A-4af8-AFFB-BBA03CCF543D"
    'control combo box
    Friend Const CControlComboBoxClassID As String = "9CBBADB1-34FB-4559-B958-B24C5D407719"
    Friend Const CControlComboBoxInterfaceID As String = "87492E84-DCE4-4486-A377-7184EE70C387"
    Friend Const CControlComboBoxEventID As String = "66DD70F9-D990-45f7-BED0-E7EA58F03EAD"
    'control display colors
    Friend Const CControlDisplayColorsClassID As String = "37FBD366-123A-4e2f-9E93-67CE318947C3"
    Friend Const CControlDisplayColorsInterfaceID As String = "FBC48653-5995-4a6b-88AA-D707F1E9F8CD"
    Friend Const CControlDisplayColorsEventID As String = "EFD678B7-D8FB-4ff8-BC5B-15053415AD5C"
    'control frame
    Friend Const CControlFrameClassID As String = "868751E7-2B7C-44af-ACB5-60BFB4FEA2DE"
    Friend Const CControlFrameInterfaceID As String = "6FCDCFA6-BA6A-47c9-A850-E62FE903B204"
    ''' <summary>
    ''' No two constants in this module may share a value. If they did, COM would resolve two
    ''' different types under one ID.
    ''' </summary>
    Friend Const CControlFrameEventID As String = "0F9CDE27-3377-4dcb-A719-05892D95F9BF"
    'control grid
    Friend Const CControlGridClassID As String = "82B06F63-7DC4-418c-A5E5-A093AE4850EF"
    Friend Const CControlGridInterfaceID As String = "0C0C9A0E-B8B1-4ef9-B046-AF9FE1726901"
    Friend Const CControlGridEventID As String = "014499C0-35C6-435d-B4DF-FDB21C02FAEE"
    'control horizontal scrollbar
    Friend Const CControlHScrollbarClassID As String = "40AD53F7-7E4D-4a54-9120-35845CA27950"
    Friend Const CControlHScrollbarInterfaceID As String = "9962B1C3-8733-416d-8C46-E2D28CEA2AC9"
    Friend Const CControlHScrollbarEventID As String = "B96A5325-EFCF-4eaa-9384-C0AB1D12DF19"
    'control label
    Friend Const CControlLabelClassID As String = "3D2646B2-0D31-4676-BB6B-0E2FA914CB22"
    Friend Const CControlLabelInterfaceID As String = "1C0E77C9-A64E-46f2-BA8A-AF089667F23D"
    ''' <summary>
    ''' Friend limits these names to this assembly. Outside code sees only the GUID values, once
    ''' they are applied through attributes.
    ''' </summary>
    Friend Const CControlLabelEventID As String = "E2709C92-3481-4a4c-B4AD-922E1C327468"
    'control optionbutton
    Friend Const CControlOptionButtonClassID As String = "248371FD-34CC-49c4-8E4C-77977E9C7BB7"
    Friend Const CControlOptionButtonInterfaceID As String = "D585A3E0-E6DD-4f55-B260-A72274F492A4"
    Friend Const CControlOptionButtonEventID As String = "2CBA6BB0-ADBA-4d9d-B5F0-DD399922766F"
    'control statusbar
    Friend Const CControlStatusbarClassID As String = "7792C65A-889A-46e9-9258-30041A33AFC4"
    Friend Const CControlStatusbarInterfaceID As String = "FF714EF5-6101-408a-8092-C77B41411A60"
    Friend Const CControlStatusbarEventID As String = "092C01B7-34DC-4471-B191-51CA86B494EB"
    'control vertical scrollbar
    Friend Const CControlVScrollbarClassID As String = "D4B00779-0963-44e2-965A-878A7E7D3673"
    Friend Const CControlVScrollbarInterfaceID As String = "2AF015D8-73F7-431f-BE22-489176C8909B"
    ''' <summary>
    ''' Each triple needs three distinct values, because the class, its interface and its event
    ''' interface are separate COM identities.
    ''' </summary>
    Friend Const CControlVScrollbarEventID As String = "CAD5B132-24A2-43e6-A16C-EE02BC157C24"
    'control world grid
    Friend Const CControlWorldGridClassID As String = "D6C0B16E-996A-414f-873B-01B829A6713D"
    Friend Const CControlWorldGridInterfaceID As String = "5435BE1F-2FF4-449d-B76F-C39B10E23B03"
    Friend Const CControlWorldGridEventID As String = "927F39C8-18D4-4f7a-8814-1C8AFA8081C5"
    'class CVTControlsLib
    Friend Const CVTControlsLibClassID As String = "CE8E3E80-6B22-420b-AE12-CEDFCBD3FF6A"
    Friend Const CVTControlsLibInterfaceID As String = "7AD7469D-765E-433f-9255-BF59ABC918C0"
    ''' <summary>
    ''' This triple belongs to a class rather than a control, but it takes the same class, interface
    ''' and event shape as the control entries.
    ''' </summary>
    Friend Const CVTControlsLibEventID As String = "B885B20C-0AE3-4bea-876D-F38BC06BBFB8"
    'class CTexturedSquare
    Friend Const CTexturedSquareClassID As String = "57B35E19-3DFF-4504-802A-FC1AAD587029"
    Friend Const CTexturedSquareInterfaceID As String = "923FC64D-A91D-4c68-983C-E0C6ED5FDE07"
    ''' <summary>
    ''' CTexturedSquare keeps the same three-part shape, so its event ID is defined here whether or
    ''' not the class raises events.
    ''' </summary>
    Friend Const CTexturedSquareEventID As String = "5F691C21-8F98-45fe-BEFF-860310986073"
    'ivtcontrols
    Friend Const IVTControls_GUID As String = "D28FC471-BAC3-473c-9F0D-D0DB1C51A2FE"
    ''' <summary>
    ''' IVTControlsClient_GUID is likewise a single value, and it must differ from IVTControls_GUID
    ''' so that COM treats the two interfaces as distinct.
    ''' </summary>
    Friend Const IVTControlsClient_GUID As String = "A6E449B5-F381-49f9-B432-70DDCDD216FE"

End Module
