Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports VTBase70

Partial Public Module modCommGlobal

    ' Changes in the TripleDES key and/or initialization vector (IV)
    ' have to be coordinated with other areas:
    '   - EncryptTripleDES() and DecryptTripleDES() work properly only if
    '     they use the same values for key and initialization vector

    Private Const FENVELIO_3DESKEY As String = "<3DES-KEY-24-CHARACTERS>"    ' Key used - EncryptTripleDES() and DecryptTripleDES()
    Private Const FENVELIO_IV As String = "<3DESIV>"             ' array of initialization bytes

    Public Function EncryptTripleDES(ByVal sData As String) As Byte()
        Const METHOD_NAME As String = NAMESPACE_NAME & ".EncryptTripleDES"
        Const WHERE_AM_I As String = "modCommGlobals : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            Dim TDESProvider As New System.Security.Cryptography.TripleDESCryptoServiceProvider()
            Dim memStream As New System.IO.MemoryStream()
            Dim byKey As Byte() = System.Text.Encoding.ASCII.GetBytes(FENVELIO_3DESKEY.ToCharArray)
            Dim byIV As Byte() = System.Text.Encoding.ASCII.GetBytes(FENVELIO_IV.ToCharArray)
            Dim byData As Byte() = System.Text.Encoding.Unicode.GetBytes(sData)

            TDESProvider.Key = byKey

            'Encrypting data and writing it to the memory stream
            Dim cryptoStream As New System.Security.Cryptography.CryptoStream(memStream, TDESProvider.CreateEncryptor(byKey, byIV), CryptoStreamMode.Write)
            cryptoStream.Write(byData, 0, byData.Length)
            cryptoStream.FlushFinalBlock()

            'Retrieving the enrypted data from the memory stream
            Dim byResult As Byte() = memStream.ToArray()
            EncryptTripleDES = byResult
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function

    ' will work properly if the data was encrypted by EncryptTripleDES()
    Public Function DecryptTripleDES(ByVal anData() As Byte) As String
        Const METHOD_NAME As String = NAMESPACE_NAME & ".DecryptTripleDES"
        Const WHERE_AM_I As String = "modCommGlobals : " & METHOD_NAME
        Dim sNative As String = String.Empty
        Try
            Dim TDESProvider As New System.Security.Cryptography.TripleDESCryptoServiceProvider()
            Dim memStream As System.IO.MemoryStream
            Dim cryptoStream As CryptoStream
            Dim byKey As Byte() = System.Text.Encoding.ASCII.GetBytes(FENVELIO_3DESKEY.ToCharArray)
            Dim byIV As Byte() = System.Text.Encoding.ASCII.GetBytes(FENVELIO_IV.ToCharArray)
            Dim byData(0 To anData.Length - 1) As Byte
            Dim sResult As String
            Dim sData As New System.Text.StringBuilder        ' to improve concatenation performance
            Dim nPos As Integer

            'Decrypting data
            memStream = New System.IO.MemoryStream(anData)
            TDESProvider.Key = byKey
            cryptoStream = New System.Security.Cryptography.CryptoStream(memStream, TDESProvider.CreateDecryptor(byKey, byIV), CryptoStreamMode.Read)
            cryptoStream.Read(byData, 0, byData.Length)

            'Converting to string

            'Rimuovendo caratteri aggiunti in fase di encrypt
            sResult = System.Text.Encoding.Unicode.GetString(byData)
            nPos = InStr(sResult, vbNullChar)

            If nPos > 0 Then
                DecryptTripleDES = Left$(sResult, nPos - 1)
            Else
                DecryptTripleDES = sResult
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
        End Try
    End Function


End Module
