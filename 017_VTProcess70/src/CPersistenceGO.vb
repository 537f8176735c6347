' Keeps a version-tagged byte buffer of persisted graph-object records and converts it to and from
' older formats. Byte 0 holds the format version. From byte 1 the records follow: each starts with
' a 32-bit length that counts the whole record, has the graph type byte right after that length
' and a zero-terminated area id in its last 32 bytes, and four zero bytes end the list.
' AddSBlob2BBlob and AppendBlob insert records where the terminator sat. The BBlob setter upgrades
' version 1 and 2 buffers and trims the result to the walked size. EnumBegin followed by repeated
' EnumNextSBlob calls walks the records through a shared cursor and area filter.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase70
Imports VTBase70.modOTError
Imports VTVBA70.modGlobals

''' <summary>
''' ComClass exposes the class to COM clients, such as the VB6 callers mentioned below, under fixed
''' class and interface ids.
''' </summary>
<ComClass("BAA5C5BD-496F-426A-8D16-6584F0E4A345", "ECAA4979-BFFC-4206-8FF4-1658CB2F874E")> _
Public Class CPersistenceGO

#Region " Constants for data storage inside the BBlob"
    Private Const VERSION_1 As Byte = 1
    Private Const VERSION_2 As Byte = 2
    ''' <summary>
    ''' Written to index 0 of every new or converted buffer; the setter steps version 1 and 2
    ''' buffers up to it.
    ''' </summary>
    Private Const CURRENT_VERSION As Byte = 3
    Private Const BBOOL_TRUE As Byte = 1
    Private Const BBOOL_FALSE As Byte = 0

    Private Const SIG_OPENCLOSE_LONG As Int32 = 0
    Private Const SIG_OPENCLOSE_SHORT As Int32 = 1
    Private Const SIG_REINFORCE_LONG As Int32 = 2
    Private Const SIG_REINFORCE_SHORT As Int32 = 3
#End Region

    ''' <summary>
    ''' Buffer layout: version byte at 0, records from 1, then a four-byte zero terminator, so an
    ''' empty buffer is five bytes long.
    ''' </summary>
    Private manBBlob() As Byte
    ''' <summary>
    ''' Enumeration cursor: the index of the next record header that EnumNextSBlob reads; 1 is the
    ''' first record.
    ''' </summary>
    Private mlPosition As Int32
    ''' <summary>
    ''' Area filter for enumeration; an empty value matches every record.
    ''' </summary>
    Private msAreaId As String

    ''' <summary>
    ''' These RtlMoveMemory overloads copy raw bytes between array elements and Int16/Int32
    ''' variables, which is how record lengths are read and written in native byte order.
    ''' </summary>
    Private Declare Sub MoveMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef hpvDest As Byte, ByRef nData As Byte, ByVal cbCopy As Int32)
    Private Declare Sub MoveMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef hpvDest As Byte, ByRef bData As Int32, ByVal cbCopy As Int32)
    Private Declare Sub MoveMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef hpvDest As Short, ByRef bData As Byte, ByVal cbCopy As Int32)
    Private Declare Sub MoveMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef hpvDest As Int32, ByRef bData As Byte, ByVal cbCopy As Int32)

    Public Sub Reset()
        'DESCRIPTION:   Initialize the object
        Dim sProcName As String = String.Empty
        Try
            ' Five bytes: the version byte plus the four zero bytes that end an empty record list.
            ReDim manBBlob(4)
            manBBlob(0) = CURRENT_VERSION
            mlPosition = 1
            msAreaId = ""
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    <Obsolete("Onlyto be used from VB6. Use BBlob (Set) directly!")> _
    Public Sub SetBBlob(ByRef abData() As Byte)
        'DESCRIPTION:   Sets the BBlob attribute, preserving possible data in the property that is not known by the calling process.
        '               Obsolete: Should be deleted when all calling processes use the .NET code
        Dim sProcName As String = String.Empty
        Try
            ' Goes through the property setter, so version conversion and size trimming apply here
            ' too.
            BBlob = abData
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    Public Property BBlob() As Byte()
        'DESCRIPTION:   Returns or sets the entire BBlob
        Get
            'EXPL: Because some places VB6 code uses Bbob, a structure with only version and null terminator should return nothing.
            Dim sProcName As String = String.Empty
            Dim cBBlob() As Byte, nCurSize As Integer

            Try
                ' An upper bound of 4 or less means there is nothing past the terminator, so
                ' Nothing is returned.
                If UBound(manBBlob) <= 4 Then
                    BBlob = Nothing
                Else
                    'VB6 code runs into bugs tyring to read odd sizes
                    cBBlob = manBBlob
                    nCurSize = UBound(cBBlob) + 1
                    ' A 47-byte buffer gives 47 Mod 4 = 3, so the upper bound becomes 46 + 1 = 47
                    ' and the copy is 48 bytes; the setter later drops such padding through
                    ' GetSize.
                    If nCurSize Mod 4 <> 0 Then
                        ReDim Preserve cBBlob(nCurSize - 1 + (4 - nCurSize Mod 4))
                    End If

                    BBlob = cBBlob
                End If
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal abData() As Byte)
            On Error GoTo Let_Error
            Dim lNewSize As Int32
            Dim nIdx As Int32

            If abData Is Nothing Then
                ' Nothing yields a two-byte buffer; the resize to GetSize at the end extends it to
                ' the five-byte empty form.
                ReDim manBBlob(1)
                manBBlob(0) = CURRENT_VERSION
                manBBlob(1) = BBOOL_FALSE
            Else
                ' Copies from index 0 upward, so abData is treated as zero-based.
                lNewSize = UBound(abData)
                ReDim manBBlob(lNewSize)
                For nIdx = 0 To lNewSize
                    manBBlob(nIdx) = abData(nIdx)
                Next
            End If

            ' The upgrades run in sequence, so a version 1 buffer passes through both conversions.
            If manBBlob(0) = VERSION_1 Then
                'EXPL Backward compatibility with v2
                ConvertBlobVersion1to2()
                manBBlob(0) = VERSION_2
            End If
            ' After the upgrades, the buffer is cut or zero-extended to the size found by walking
            ' the records. This drops padding added by the getter or by ConvertBlobVersion2to3.
            If manBBlob(0) = VERSION_2 Then
                ConvertBlobVersion2to3()
                manBBlob(0) = CURRENT_VERSION
            End If

            'The size is not always correct. Use the stored size in stead
            ReDim Preserve manBBlob(GetSize() - 1)

            Exit Property
' Errors in the setter are logged and not raised, so manBBlob keeps whatever state it had reached.
Let_Error:
            Log("Let BBlob error (" & Err.Number & "): " & Err.Description)
        End Set
    End Property

    Public Sub AddSBlob2BBlob(ByRef anSBlob() As Byte, ByVal nLenSBlob As Int32, ByVal sAreaId As String)
        'DESCRIPTION: Add the SBLOB (to be persisted) to the object blob
        Dim sProcName As String = String.Empty
        Dim nOldSize As Int32

        Try
            ' nOldSize - 3 is where the four-byte terminator starts, and the new record overwrites
            ' it. For example, an empty buffer (upper bound 4) with nLenSBlob 10 grows to upper
            ' bound 46: the record takes 1..42 and the new terminator 43..46.
            nOldSize = UBound(manBBlob)
            ReDim Preserve manBBlob(nOldSize + nLenSBlob + 32)
            ' The SBlob is copied whole, including its own length prefix, which is overwritten
            ' below with the length plus 32.
            MoveMemory(manBBlob(nOldSize - 3), anSBlob(0), nLenSBlob)
            'Add area id sub-type
            StringToByteArray(sAreaId, manBBlob, nOldSize - 3 + nLenSBlob)
            nLenSBlob += 32
            MoveMemory(manBBlob(nOldSize - 3), nLenSBlob, Len(nLenSBlob))
            ' The new terminator sits directly after the enlarged record.
            manBBlob(nOldSize + nLenSBlob - 3) = 0
            manBBlob(nOldSize + nLenSBlob - 2) = 0
            manBBlob(nOldSize + nLenSBlob - 1) = 0
            manBBlob(nOldSize + nLenSBlob) = 0
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same layout as AddSBlob2BBlob, but the size comes from the array bounds and the bytes are
    ''' copied in a loop.
    ''' </summary>
    Public Sub AppendBlob(ByRef abData() As Byte, ByVal sAreaId As String)
        'DESCRIPTION: Persist the object to the blob
        Dim sProcName As String = String.Empty
        Dim nIndex As Int32, nTotalSize As Int32, nOldSize As Int32

        Try
            If abData Is Nothing Then Exit Sub

            nOldSize = UBound(manBBlob)

            nTotalSize = UBound(abData) - LBound(abData) + 1
            ReDim Preserve manBBlob(nOldSize + nTotalSize + 32)
            'Add area id sub-type
            StringToByteArray(sAreaId, manBBlob, nOldSize - 3 + nTotalSize)
            For nIndex = LBound(abData) To UBound(abData)
                ' When abData is zero-based, the data starts at the old terminator and ends just
                ' before the area id written above, so the two do not overlap.
                manBBlob(nOldSize - 3 + nIndex) = abData(nIndex)
            Next nIndex
            nTotalSize += 32
            MoveMemory(manBBlob(nOldSize - 3), nTotalSize, Len(nTotalSize))
            manBBlob(nOldSize + nTotalSize - 3) = 0
            manBBlob(nOldSize + nTotalSize - 2) = 0
            manBBlob(nOldSize + nTotalSize - 1) = 0
            manBBlob(nOldSize + nTotalSize) = 0
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the cursor and filter shared with EnumNextSBlob; AddSBlob2BBlob and AppendBlob do not
    ''' move the cursor.
    ''' </summary>
    Public Sub EnumBegin(ByVal sAreaId As String)
        'DESCRIPTION:   Set the enum pointer to the beginning of the blob
        '               This command must be called before the first EnumNext command
        Dim sProcName As String = String.Empty
        Try
            mlPosition = 1
            msAreaId = sAreaId
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    Public Function EnumNextSBlob(ByRef nGOType As enuGraphType, ByRef sAreaId As String, ByRef abData() As Byte) As Boolean
        'DESCRIPTION: If there is a next SBlob, the next SBlob and its area id are stored in abData and sAreaId.
        '             Next time EnumNextSBlob is called, the following SBlob will be returned
        '               Return value is True
        '             else, return value is False
        '             The graph type is returned in nGOType
        Dim sProcName As String = String.Empty
        Dim nSBlob() As Byte
        Dim bGotSBlob As Boolean
        Dim sAreaIdSub As String
        Dim lLen As Int32

        Try
            ' Records whose area id does not match are skipped, because mlPosition advances past
            ' every record that is read.
            Do Until bGotSBlob = True
                ' A minimum of 32 rejects headers too short to hold the area slot; zero means the
                ' terminator or a malformed length was reached.
                lLen = ReadRecordLength(manBBlob, mlPosition, 32)
                If lLen = 0 Then
                    'No next element: Do not adapt mlPosition!!!
                    EnumNextSBlob = False
                    ' Reset position again for next function call
                    ' that may not have enumbegin called before
                    ' e.g. CEventPatternSearch : AddIntraDaySignal
                    mlPosition = 1
                    msAreaId = ""
                    Exit Do
                End If
                'The AreaId is used to determine whether the element is
                'an object that is bound to or part of the PCD
                sAreaIdSub = ByteArrayToString(manBBlob, mlPosition + lLen - 32)
                ' Get next SBLOB if AreaId requirement is fullfilled
                If msAreaId = "" Or StrComp(msAreaId, sAreaIdSub, CompareMethod.Text) = 0 Then
                    ' The area match ignores case. A record at position 1 with length 42 has its
                    ' type at index 5 and its area id at 11, and the next record starts at 43.
                    ' abData receives all 42 bytes, length prefix and area slot included.
                    ReDim nSBlob(lLen - 1)
                    nGOType = manBBlob(mlPosition + Len(lLen))
                    MoveMemory(nSBlob(0), manBBlob(mlPosition), lLen)
                    abData = nSBlob
                    sAreaId = sAreaIdSub
                    bGotSBlob = True
                End If
                ' increment position pointer to the next GO
                mlPosition += lLen
            Loop
            ' True only when a matching record was copied out.
            EnumNextSBlob = bGotSBlob
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Walks the length chain from index 1 and returns the total buffer size, meaning the end of
    ''' the last record plus four terminator bytes. One 42-byte record moves nPos from 1 to 43, a
    ''' zero is read there, and the result is 47.
    ''' </summary>
    Private Function GetSize() As Int32
        Dim nPos As Int32
        Dim nLen As Int32
        nPos = 1
        Do
            nLen = ReadRecordLength(manBBlob, nPos, 1)
            nPos += nLen
        Loop Until nLen = 0
        GetSize = nPos + Len(nLen)
    End Function

    Private Function ReadRecordLength(ByRef abyVal() As Byte, ByVal nPos As Int32, ByVal nMinLen As Int32) As Int32
        'Returns the record length stored at nPos, or 0 when it does not describe a record inside the array
        Dim nLen As Int32
        ' A null array, a negative position or fewer than four bytes from nPos cannot hold a
        ' length.
        If abyVal Is Nothing OrElse nPos < 0 OrElse nPos > UBound(abyVal) - 3 Then Return 0
        MoveMemory(nLen, abyVal(nPos), Len(nLen))
        ' Lengths below nMinLen, zero and negatives included, or running past the array end are
        ' reported as 0, which callers treat as the end of the list.
        If nLen < nMinLen OrElse nLen > UBound(abyVal) + 1 - nPos Then Return 0
        Return nLen
    End Function

    ''' <summary>
    ''' Version 1 records have no area id. Each record is loaded into a graph object chosen by its
    ''' type byte, and that object's chart zone decides the area id placed in a new 32-byte slot.
    ''' Records of unlisted types, or with a zone other than price or volume, are dropped, and the
    ''' rebuilt list replaces manBBlob.
    ''' </summary>
    Private Sub ConvertBlobVersion1to2()
        Dim nGOType As enuGraphType, nSBlob() As Byte, nBigBlob() As Byte
        Dim nPointer As Int32, nNewPointer As Int32
        Dim nZone As enuPCDChartZone
        Dim sAreaId As String
        Dim lLen As Int32
        Dim lLenNew As Int32
        Dim oGO As IOTGraph

        nPointer = 1
        nNewPointer = 1
        Do
            ' A minimum of 5 covers the four-byte length plus the type byte.
            lLen = ReadRecordLength(manBBlob, nPointer, Len(lLen) + 1)
            If lLen = 0 Then Exit Do
            ReDim nSBlob(lLen - 1)
            nGOType = manBBlob(nPointer + Len(lLen))
            MoveMemory(nSBlob(0), manBBlob(nPointer), lLen)
            nPointer = nPointer + lLen
            Select Case nGOType
            Case enuGraphType.LINE, enuGraphType.ARROWHEAD, enuGraphType.ARROW, enuGraphType.RAY
                oGO = New VTGraphs70.CDrawTrendline
            Case enuGraphType.Text2Show
                oGO = New VTTextBox70.NSTextBoxClass
            Case enuGraphType.Fibonacci, enuGraphType.TimeZone
                oGO = New VTGraphs70.CDrawEights
            Case enuGraphType.RewardRisk
                oGO = New VTGraphs70.CDrawRewardRisk
            Case enuGraphType.Fulcrum
                oGO = New VTGraphs70.CDrawFulcrum
            Case enuGraphType.Alerts
                oGO = New VTGraphs70.CDrawAlert
            Case enuGraphType.SignalWithStops
                oGO = New VTVotingEngine70.CSignalWithStops
                ' SignalWithStops objects are also registered through
                ' goIDE.AddVBAScriptNotification during conversion.
                goIDE.AddVBAScriptNotification(oGO)
            Case Else
                oGO = Nothing
            End Select
            If Not oGO Is Nothing Then
                oGO.SetSettings(nSBlob)
                nZone = oGO.GetProperties(enuOTPropertyTypes.OTPZone)
                Select Case nZone
                Case enuPCDChartZone.PRICE : sAreaId = "|PRICE|"
                Case enuPCDChartZone.VOLUME : sAreaId = "|VOLUME|"
                Case Else : sAreaId = ""
                End Select
                If sAreaId <> "" Then
                    ' A 20-byte record becomes 52 bytes: its copied header gets the new length,
                    ' the 20 bytes go to nNewPointer and the area id fills the next 32.
                    lLenNew = lLen + 32
                    ' The first ReDim Preserve creates nBigBlob; index 0 stays zero until the
                    ' caller writes the version there.
                    ReDim Preserve nBigBlob(nNewPointer + lLenNew - 1)
                    MoveMemory(nSBlob(0), lLenNew, Len(lLenNew))
                    MoveMemory(nBigBlob(nNewPointer), nSBlob(0), lLen)
                    nNewPointer = nNewPointer + lLen
                    StringToByteArray(sAreaId, nBigBlob, nNewPointer)
                    nNewPointer = nNewPointer + 32
                End If
            End If
        Loop

        ' With no kept records, the buffer becomes the five-byte empty form.
        If nNewPointer > 1 Then
            manBBlob = nBigBlob
            ReDim Preserve manBBlob(nNewPointer + 2)
        Else
            ReDim manBBlob(4)
        End If
    End Sub

    ''' <summary>
    ''' Widens each record's length from 16 to 32 bits. It reads an Int16 at lPos, grows the array
    ''' by two bytes, shifts everything from lPos two places right, and then writes an Int32 of the
    ''' old length plus 2 at lPos. For example, a 40-byte record becomes 42 bytes and the next one
    ''' is read at lPos + 42.
    ''' </summary>
    Private Sub ConvertBlobVersion2to3()
        Dim lPos As Int32
        Dim lSizeOld As Int32
        Dim lSizeInclude As Int32
        Dim exSize As Int16
        'This is a BIG bug in VB6. It uses Len(i) = 4 in stead of Len(i) = 2!

        lPos = 1
        Do
            ' The loop stops when fewer than two bytes remain or the length is zero, negative or
            ' past the end. The array still grows by two bytes on that last pass, and the setter's
            ' GetSize trim removes them.
            If lPos < 0 OrElse lPos + 1 > UBound(manBBlob) Then
                exSize = 0
            Else
                MoveMemory(exSize, manBBlob(lPos), Len(exSize))
                If exSize > UBound(manBBlob) + 1 - lPos Then exSize = 0
            End If
            lSizeOld = UBound(manBBlob) + 1
            ReDim Preserve manBBlob(lSizeOld + 1)
            If exSize > 0 Then
                ' RtlMoveMemory copes with the overlapping source and destination here.
                MoveMemory(manBBlob(lPos + 2), manBBlob(lPos), lSizeOld - lPos)
                lSizeInclude = exSize + 2
                MoveMemory(manBBlob(lPos), lSizeInclude, Len(lSizeInclude))
                lPos = lPos + lSizeInclude
            End If
        Loop While exSize > 0
    End Sub

    ''' <summary>
    ''' Writes each character's Asc code from nOffset, followed by one zero byte. The string is cut
    ''' only when it is longer than the whole array, so fitting inside the 32-byte slot depends on
    ''' the caller's string.
    ''' </summary>
    Private Sub StringToByteArray(ByVal sVal As String, ByRef abyVal() As Byte, ByVal nOffset As Int32)
        Dim nIdx As Int32

        If Len(sVal) > (UBound(abyVal) + 1) Then
            sVal = Mid(sVal, 1, UBound(abyVal) - 1)
        End If
        For nIdx = 1 To Len(sVal)
            abyVal(nOffset + nIdx - 1) = Asc(Mid(sVal, nIdx, 1))
        Next nIdx
        abyVal(nOffset + nIdx - 1) = 0
    End Sub

    ''' <summary>
    ''' Collects characters from nOffset until a zero byte, stopping before the array's last byte.
    ''' </summary>
    Private Function ByteArrayToString(ByRef abyVal() As Byte, ByVal nOffset As Int32) As String
        Dim nIdx As Int32
        Dim sVal As String

        For nIdx = nOffset To UBound(abyVal) - 1
            If abyVal(nIdx) = 0 Then Exit For
            sVal &= Chr(abyVal(nIdx))
        Next nIdx
        ByteArrayToString = sVal
    End Function
End Class
