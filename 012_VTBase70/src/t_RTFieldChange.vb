<System.Runtime.InteropServices.Guid("4F589D0F-0C18-40EE-8EF7-DA1E741C9E5A")> _
Public Structure t_RTFieldChange
    'This structures are sent to the VTRT server so pinvoked as thus
    Dim nNumFields As Int16 'In range 0, 32767
    ''' <summary>
    ''' nNumFields, anFields and aoValues are set independently, and nothing here keeps the
    ''' count equal to the array lengths.
    ''' </summary>
    Dim anFields() As enuField 'unsigned char[] anFields; 8 bit to save space
    ''' <summary>
    ''' Values go out as a SAFEARRAY of VARIANT, so each element keeps its own type; a Single
    ''' stays a Single.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=Runtime.InteropServices.VarEnum.VT_VARIANT)> _
    Dim aoValues() As Object 'VARIANT aoValues[]; //Need both variants to save space (singles need to be singles)
    ''' <summary>
    ''' As a VARIANT_BOOL, True marshals as -1 and False as 0.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> _
    Dim bCorrection As Boolean
End Structure
