''' <summary>
''' Encrypts UTF-8 text to Triple DES bytes and decrypts such bytes back to text, both functions
''' using the same module-level key and IV. Each pushes data through a write-mode CryptoStream into
''' a MemoryStream, flushes the final block, then copies the stream into a new array. Decryption
''' recovers only text encrypted with the same key and IV.
''' </summary>
Public Module Cryptography

    ''' <summary>
    ''' 24 bytes selects three-key Triple DES; the key is shared by both functions so decryption
    ''' reverses encryption.
    ''' </summary>
    Private key As Byte() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
    ''' <summary>
    ''' 8 bytes matches the Triple DES block size.
    ''' </summary>
    Private iv As Byte() = {1, 2, 3, 4, 5, 6, 7, 8}

    Public Function EncryptWithTripleDES(ByVal plainText As String) As Byte()
        Dim utfText As New System.Text.UTF8Encoding
        Dim inputByteArray As Byte() = utfText.GetBytes(plainText)
        Dim tripDES As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Dim encryptor As System.Security.Cryptography.ICryptoTransform = tripDES.CreateEncryptor(Key, IV)
        Dim mStream As New System.IO.MemoryStream
        Dim cStream As New System.Security.Cryptography.CryptoStream(mStream, encryptor, System.Security.Cryptography.CryptoStreamMode.Write)
        cStream.Write(inputByteArray, 0, inputByteArray.Length)
        ' Adds padding to the last block, so 5 input bytes yield 8 output bytes.
        cStream.FlushFinalBlock()
        mStream.Position = 0
        ' A VB array bound is the last index, so this allocates exactly Length bytes.
        Dim bResult(CInt(mStream.Length - 1)) As Byte
        mStream.Read(bResult, 0, CInt(mStream.Length))
        cStream.Close()
        Return bResult
    End Function

    Public Function DecryptWithTripleDES(ByVal inputInBytes As Byte()) As String
        Dim utfText As New System.Text.UTF8Encoding
        Dim tripDES As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Dim encryptor As System.Security.Cryptography.ICryptoTransform = tripDES.CreateDecryptor(Key, IV)
        Dim mStream As New System.IO.MemoryStream
        Dim cStream As New System.Security.Cryptography.CryptoStream(mStream, encryptor, System.Security.Cryptography.CryptoStreamMode.Write)
        cStream.Write(inputInBytes, 0, inputInBytes.Length)
        ' Strips the padding, and throws if the padding is invalid, such as after a wrong key.
        cStream.FlushFinalBlock()
        mStream.Position = 0
        ' For ciphertext of an empty string, Length is 0, so the bound of -1 gives an empty array
        ' and an empty result.
        Dim bResult(CInt(mStream.Length - 1)) As Byte
        mStream.Read(bResult, 0, CInt(mStream.Length))
        cStream.Close()
        Dim utfOutput As New System.Text.UTF8Encoding
        Return utfOutput.GetString(bResult)
    End Function

End Module
