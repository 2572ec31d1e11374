Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts and decrypts strings with DES in two formats that do not interoperate. Encrypt and
''' Decrypt use UTF-8 text, the first eight key characters as UTF-8 bytes, a fixed IV and Base64
''' output. SerialEncrypt and SerialDecrypt use the system default encoding, sKey's ASCII bytes as
''' both key and IV, and uppercase hex. Each pair needs the same key on both sides, and every public
''' method returns a sentinel string instead of throwing. GetSerialNumberHard builds a 16-character
''' code from the MD5 values GetHash returns.
''' </summary>
Public Class Security
    '参数:strValue   ----是输入的字符串
    '返回值:返回字符串的md5hash码,字节序(16位)
    Private Shared Function GetHash(ByVal strValue As String) As Byte()
        ' MD5 always yields 16 bytes. GetSerialNumberHard relies on that length when it XORs two
        ' hashes index by index.
        Dim md5 As New MD5CryptoServiceProvider
        Dim bytesToHash() As Byte = System.Text.Encoding.UTF8.GetBytes(strValue)
        GetHash = (md5.ComputeHash(bytesToHash))
        md5.Clear()
        Return GetHash
    End Function

    '参数:strValue   ----加密文本
    '          strEncrKey   ----加密的密钥,
    '返回值:返回加密后的Base64   string
    Public Function Encrypt(ByVal strValue As String, Optional ByVal strEncrKey As String = "CHANGEME") As String
        Try
            ' A key shorter than eight characters makes Substring throw. Eight characters that
            ' encode to more than eight UTF-8 bytes are not a valid DES key. Both cases land in
            ' the Catch and return an empty string.
            Dim byKey() As Byte = System.Text.Encoding.UTF8.GetBytes(strEncrKey.Substring(0, 8))
            Dim byIV() As Byte = New Byte() {&H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8}
            Dim des As New DESCryptoServiceProvider()
            Dim inputByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(strValue)
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(byKey, byIV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' Flushing writes the padded final block, so the ciphertext length is a multiple of
            ' eight bytes: five input bytes become eight, which Base64 renders as 12 characters.
            cs.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray)
        Catch
            Return ""
        End Try
    End Function

    '参数:strValue   ----要解密的文本
    '          strEncrKey   ----密钥,除必须与加密密钥完全一致外，密钥的长度必须满足要求
    '返回值:返回解密后的正文
    Public Function Decrypt(ByVal strValue As String, Optional ByVal strEncrKey As String = "CHANGEME") As String
        Try
            Dim byKey As Byte() = System.Text.Encoding.UTF8.GetBytes(strEncrKey.Substring(0, 8))
            Dim byIV As Byte() = New Byte() {&H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8}
            Dim des As New DESCryptoServiceProvider()
            Dim inputByteArray As Byte() = Convert.FromBase64String(strValue)
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(byKey, byIV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
        Catch
            ' Bad Base64, a wrong key or bad padding all yield the string "0" here, not the empty
            ' string that Encrypt uses.
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' 序列号加密算法
    ''' </summary>
    ''' <param name="pToEncrypt">被加密数据</param>
    ''' <param name="sKey">密匙</param>
    Public Shared Function SerialEncrypt(ByVal pToEncrypt As String, ByVal sKey As String) As String
        On Error GoTo L0
        Dim des As New DESCryptoServiceProvider() '把字符串放入byte数组
        ' Encoding.Default depends on the machine's code page, and SerialDecrypt must decode with
        ' the same one to get the text back.
        Dim inputByteArray() As Byte = Encoding.Default.GetBytes(pToEncrypt)     '建立加密对象的密钥和偏移量，此值重要，不能修改
        ' sKey must be exactly eight ASCII characters to be a valid DES key; the same bytes also
        ' serve as the IV.
        des.Key = ASCIIEncoding.ASCII.GetBytes(sKey)
        des.IV = ASCIIEncoding.ASCII.GetBytes(sKey)
        Dim ms As New System.IO.MemoryStream()
        Dim cs As New CryptoStream(ms, des.CreateEncryptor(), CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        Dim ret As New StringBuilder()
        ' Each ciphertext byte becomes two uppercase hex digits, so an 8-byte block gives a
        ' 16-character string.
        For Each b As Byte In ms.ToArray() 'Format(b, "X2") 格式化显示16进制显示，每次为2位
            ret.AppendFormat("{0:X2}", b)
        Next
        SerialEncrypt = ret.ToString()
        Exit Function
L0:
        SerialEncrypt = "0"
    End Function

    ''' <summary>
    ''' DES序列号解密算法
    ''' </summary>
    ''' <param name="pToDecrypt">被解密数据</param>
    ''' <param name="sKey">密匙</param>
    Public Shared Function SerialDecrypt(ByVal pToDecrypt As String, ByVal sKey As String) As String
        On Error GoTo L0
        Dim des As New DESCryptoServiceProvider()
        Dim hex As Integer         '把加密后的字符串参数转化成byte数组
        ' VB's / is floating-point division, so odd lengths round. Length 5 gives an upper bound
        ' of 1.5, rounded to 2, and reading the third pair runs past the string and jumps to L0.
        Dim bytes(pToDecrypt.Length / 2 - 1) As Byte
        For x As Integer = 0 To pToDecrypt.Length / 2 - 1
            hex = Convert.ToInt32(pToDecrypt.Substring(x * 2, 2), 16)
            bytes(x) = CByte(hex)
        Next '建立加密对象的密钥和偏移量，此值重要，不能修改
        des.Key = ASCIIEncoding.ASCII.GetBytes(sKey)
        des.IV = ASCIIEncoding.ASCII.GetBytes(sKey)
        Dim ms As New System.IO.MemoryStream()
        Dim cs As New CryptoStream(ms, des.CreateDecryptor(), CryptoStreamMode.Write)
        cs.Write(bytes, 0, bytes.Length)
        cs.FlushFinalBlock()
        SerialDecrypt = Encoding.Default.GetString(ms.ToArray())
        Exit Function
L0:
        SerialDecrypt = "0"
    End Function

    Friend Shared Function GetSerialNumberHard(ByVal strSSTNo As String, ByVal strSSTName As String, ByVal dtNow As Date) As String
        Dim key() As Char = {"B", "C", "E", "F", "G", "H", "J", "K", "M", "P", "Q", "R", "T", "V", "W", "X", "Y", "2", "3", "4", "6", "7", "8", "9"}
        ' Trimming means surrounding spaces do not change the serial, and because XOR is
        ' symmetric, swapping number and name gives the same result.
        Dim tmpBytes1() As Byte = GetHash(strSSTNo.Trim)
        Dim tmpBytes2() As Byte = GetHash(strSSTName.Trim)
        For i As Integer = 0 To tmpBytes1.Length - 1
            tmpBytes1(i) = tmpBytes1(i) Xor tmpBytes2(i)
        Next
        ' Boolean.ToString gives "True" or "False", so the hashed text is the year plus a flag for
        ' months 7 to 12, and the serial changes only at each half-year boundary.
        Dim strDate As String = dtNow.Year.ToString + (dtNow.Month > 6).ToString
        tmpBytes2 = GetHash(strDate)
        For i As Integer = 0 To tmpBytes1.Length - 1
            tmpBytes1(i) = tmpBytes1(i) Xor tmpBytes2(i)
        Next
        Dim sb As New System.Text.StringBuilder
        For Each t As Byte In tmpBytes1
            ' Indexing by t Mod 24 maps each of the 16 bytes to one of the 24 characters, so byte
            ' 200 gives index 8. The result is always 16 characters.
            sb.Append(key(t Mod key.Length))
        Next
        Return sb.ToString
    End Function
End Class
