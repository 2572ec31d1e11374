''' <summary>
''' Checks CYREBEX.Security from outside. Encrypt and Decrypt must round-trip both without a key and
''' with an eight-character key, and the keyed cipher must differ and must not decrypt without its
''' key. Failure shows as "" from Encrypt with a short key and "0" from Decrypt of text that is not
''' Base64. SerialEncrypt must give upper-case hex pairs that SerialDecrypt reverses, and both give
''' "0" for a short key.
''' </summary>
Public Class SecurityTests
    Private ReadOnly sec As New CYREBEX.Security

    <Fact>
    Public Sub EncryptDecryptRoundTripWithDefaultAndGivenKey()
        Dim cipher As String = sec.Encrypt("升级 text 123")
        Assert.NotEqual("", cipher)
        Assert.Equal("升级 text 123", sec.Decrypt(cipher))

        Dim keyed As String = sec.Encrypt("升级 text 123", "abcdefgh")
        Assert.NotEqual(cipher, keyed)
        Assert.Equal("升级 text 123", sec.Decrypt(keyed, "abcdefgh"))
        Assert.NotEqual("升级 text 123", sec.Decrypt(keyed))
    End Sub

    <Fact>
    Public Sub EncryptAndDecryptReportFailure()
        Assert.Equal("", sec.Encrypt("text", "short"))
        Assert.Equal("0", sec.Decrypt("not base64 !"))
    End Sub

    <Fact>
    Public Sub SerialRoundTripInUpperCaseHex()
        Dim serial As String = CYREBEX.Security.SerialEncrypt("SN-2026-0042", "k3y8CHRS")
        Assert.Matches("^([0-9A-F]{2})+$", serial)
        Assert.Equal("SN-2026-0042", CYREBEX.Security.SerialDecrypt(serial, "k3y8CHRS"))
    End Sub

    <Fact>
    Public Sub SerialReportsFailureOnBadKey()
        Assert.Equal("0", CYREBEX.Security.SerialEncrypt("SN-2026-0042", "short"))
        Assert.Equal("0", CYREBEX.Security.SerialDecrypt("00112233", "short"))
    End Sub
End Class
