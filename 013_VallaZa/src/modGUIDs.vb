''' <summary>
''' Supplies fixed identifier strings in GUID form, grouped as one class id and one interface id per
''' measure name, all visible only inside this assembly. The module also holds one mutable integer,
''' BARS_BACK, that starts at 1 and is shared by any code in the assembly that reads or sets it.
''' Nothing here runs logic; other code refers to these members by name.
''' </summary>
Module modGUIDs

    ''' <summary>
    ''' Const values are fixed when compiling and copied into every place that uses them, so editing
    ''' a string here changes what each caller gets only after a rebuild. Every string in this
    ''' module differs from all the others, so copying one into a new entry would give two measures
    ''' the same identifier.
    ''' </summary>
    Friend Const CMeasureLibClassId As String = "C7B920DC-AA23-461E-9FB0-E54214A3868F"
    Friend Const CMeasureLibInterfaceId As String = "043262A6-4DAC-487D-96E8-E6102D4AA7A4"

    ''' <summary>
    ''' Every block follows the same pattern: a ClassId line, then an InterfaceId line with the same
    ''' measure prefix. Keep that pairing when adding a measure so the two ids stay side by side.
    ''' </summary>
    Friend Const CMeasureTrendClassId As String = "370C806A-9001-4CBE-9CBA-B38063DF2B29"
    Friend Const CMeasureTrendInterfaceID As String = "1CBC4F82-C17F-43C9-B38F-160D0D6EE1E5"

    Friend Const CMeasureAccelerationClassId As String = "D370E82B-5705-48C1-A680-37A1C9B1EE38"
    Friend Const CMeasureAccelerationInterfaceId As String = "C3655AA1-5731-4031-9BD6-CFB60BD39288"

    Friend Const CMeasureDirectionLTClassId As String = "8810E215-C581-46EA-8F47-908573BE682E"
    Friend Const CMeasureDirectionLTInterfaceId As String = "6FEAEAD6-E62B-494D-8C92-93035119BB49"

    Friend Const CMeasureDirectionMTClassId As String = "66F9D7BA-186B-40B4-92F9-B98544D8D206"
    Friend Const CMeasureDirectionMTInterfaceId As String = "49ADE110-4DBC-4DCC-9814-D5B529436E37"

    Friend Const CMeasureDirectionSTClassId As String = "6E17D73C-A10F-4D5F-B5C3-58D84D433B6E"
    Friend Const CMeasureDirectionSTInterfaceId As String = "7045B80A-C4DF-4EBF-9726-F26972CD83F4"

    Friend Const CMeasureNetPercentBarClassId As String = "BA6AF107-EF70-4BC7-A70D-2161EBF226A4"
    Friend Const CMeasureNetPercentBarInterfaceId As String = "9057BFE0-0A70-4752-9D0D-45F51BBF40F2"

    Friend Const CMeasureNetPercentClassId As String = "A82257D9-4E4D-4305-BB93-F20E66451C9D"
    Friend Const CMeasureNetPercentInterfaceId As String = "367B8BD2-4D8D-4EFE-B32C-FAFD530DED12"

    Friend Const CMeasureNetPercentSessionClassId As String = "3D5740D8-BCE4-4824-AD3C-8D889D313FA8"
    Friend Const CMeasureNetPercentSessionInterfaceId As String = "55C2DE5D-EFDF-470C-BAA7-4560CF204E00"

    Friend Const CMeasureReversalLTClassId As String = "9D978F2D-AC9C-4344-9F16-71B463FBA7C9"
    Friend Const CMeasureReversalLTInterfaceId As String = "3EE1FBF2-09F2-4AD5-BE5B-E8CCD16999F1"

    Friend Const CMeasureReversalMTClassId As String = "28AC1FFF-1676-4C88-9C5D-912DA558E380"
    Friend Const CMeasureReversalMTInterfaceId As String = "45D3E618-457D-4001-ABA2-C252804B4E25"

    Friend Const CMeasureReversalSTClassId As String = "354A0DE7-135C-444F-A0F0-F6A6C1990EA5"
    Friend Const CMeasureReversalSTInterfaceId As String = "2FA27238-BAFC-4F36-BAEA-A206D3F22B4B"

    Friend Const CMeasureTrendLTClassId As String = "6ABAEA75-CE1B-4CB2-BB6E-4D89B122009B"
    Friend Const CMeasureTrendLTInterfaceId As String = "D1D48D8A-4AB8-4843-B799-FA4138A9DA8D"

    Friend Const CMeasureTrendMTClassId As String = "4E8637E1-1919-4A7B-9943-CD29A0E3A63F"
    Friend Const CMeasureTrendMTInterfaceId As String = "C0CC6563-4E55-4A47-84BD-292BC3DCDEBA"

    Friend Const CMeasureTrendSTClassId As String = "CEC99F43-9284-43DF-849B-A5CFCC9D06EA"
    Friend Const CMeasureTrendSTInterfaceId As String = "EBEE6E48-AF1F-4D6C-9235-1DFCB8D82CA7"

    Friend Const CMeasureVelocityClassId As String = "3367A813-5E43-418C-9D3F-0648321A8F87"
    Friend Const CMeasureVelocityInterfaceId As String = "23AD9FDF-314F-4794-9498-96268C51AC98"

    Friend Const CMeasureVolatilityBreakClassId As String = "FFD0ABFA-5767-4B65-95F3-2596FD30DACF"
    Friend Const CMeasureVolatilityBreakInterfaceId As String = "494D5F72-4FA1-4C4C-8D68-C7E4C9AF0F5D"

    Friend Const CMeasureVolumeChangeClassId As String = "E2D2014D-8EC8-466B-86E4-6582AFAA47DA"
    Friend Const CMeasureVolumeChangeInterfaceId As String = "25652D83-2841-4454-9C02-32399D389554"

    ''' <summary>
    ''' Unlike the constants above, this is a plain field, so it can change at run time. Being a
    ''' module member, a single value is seen by all readers, so any change affects every later
    ''' read.
    ''' </summary>
    Friend BARS_BACK As Integer = 1

End Module
