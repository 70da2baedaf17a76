Imports System.Text
Imports System.Security.Cryptography

Namespace ZalnoDor_Fax_Administrator
''' <summary>
''' String helpers for an MD5 hex digest and for base64 encoding and decoding of UTF-8 text; dbhost
''' uses base64Encode for the registry values.
''' </summary>
Module encryption
    'Reference
    'http://www.codeproject.com/Articles/24024/Encode-Decode-strings-in-Base-and-SHA

    Function makeMD5Hash(ByVal strToHash As String) As String
        ' The input is converted to bytes as ASCII, so any non-ASCII character becomes "?" before
        ' hashing.
        Dim md5Obj As New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim bytesToHash() As Byte = System.Text.Encoding.ASCII.GetBytes(strToHash)
        bytesToHash = md5Obj.ComputeHash(bytesToHash)
        Dim strResult As String = ""
        For Each b As Byte In bytesToHash
            ' "x2" gives two lowercase hex digits per byte (10 becomes "0a"), so the 16-byte
            ' digest always yields 32 characters.
            strResult += b.ToString("x2")
        Next
        makeMD5Hash = strResult
    End Function

    Public Function base64Encode(ByVal sData As String) As String
        Try
            Dim encData_byte As Byte()
            encData_byte = New Byte((sData.Length - 1)) {}
            ' UTF-8 keeps non-ASCII text intact; "abc" gives 3 bytes, which encode to "YWJj".
            encData_byte = Encoding.UTF8.GetBytes(sData)
            Dim encodedData As String = Convert.ToBase64String(encData_byte)
            Return encodedData
        Catch ex As Exception
            ' A failure such as a Nothing input (sData.Length throws) is rethrown as a plain
            ' Exception whose message starts with "Error in base64Encode".
            Throw New Exception("Error in base64Encode" & ex.Message)
        End Try
    End Function

    Public Function base64Decode(ByVal sData As String) As String
        Try
            Dim encoder As Encoding = New UTF8Encoding()
            Dim utf8Decode As Decoder = encoder.GetDecoder()
            Dim todecode_byte As Byte() = Convert.FromBase64String(sData)
            ' The character count is measured first so the array below is sized exactly; for empty
            ' input it is 0 and the result is "".
            Dim charCount As Integer = utf8Decode.GetCharCount(todecode_byte, 0, todecode_byte.Length)
            Dim decoded_char As Char() = New [Char](charCount - 1) {}
            utf8Decode.GetChars(todecode_byte, 0, todecode_byte.Length, decoded_char, 0)
            Dim Result As String = New [String](decoded_char)
            Return Result
        Catch ex As Exception
            ' Input that is not valid base64 is returned unchanged, so plain-text values pass
            ' through; a Nothing input comes back as Nothing.
            Return sData
        End Try
    End Function

    ''' <summary>
    ''' Round-trips a sample string through base64Encode and base64Decode and shows both results in
    ''' message boxes.
    ''' </summary>
    Public Sub TestBase64Encryption()
        Dim sToEncrypt As String = "thisismypass"
        Dim sEncrypted As String = base64Encode(sToEncrypt)
        MsgBox("The Encrypted is " & sEncrypted)
        Dim sDecrypted As String = base64Decode(sEncrypted)
        MsgBox("The Decrypted is " & sDecrypted)
    End Sub
End Module
End Namespace
