''' <summary>
''' The Security hashes, against published test vectors, and the stored password.
''' </summary>
Public Class SecurityTests

    Private Const Fox As String = "The quick brown fox jumps over the lazy dog"

    <Fact>
    Public Sub HashesMatchKnownVectors()
        ' Expected hashes are uppercase hex with no separators; the HMAC cases use the key "key"
        ' over the fox sentence.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", EncryptStringMD5("abc"))
        Assert.Equal("A9993E364706816ABA3E25717850C26C9CD0D89D", EncryptStringSHA1("abc"))
        Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD", EncryptStringSHA256("abc"))
        Assert.Equal("80070713463E7749B90C2DC24911E275", EncryptStringHMACMD5(Fox, "key"))
        Assert.Equal("DE7C9B85B8B78AA6BC8A7A36F70A90701C9DB4D9", EncryptStringHMACSHA1(Fox, "key"))
        Assert.Equal("F7BC83F430538424B13298E6AA6FB143EF4D59A14946175997479DBC2D1A3CD8", EncryptStringHMACSHA256(Fox, "key"))
        ' The stored password for "admin" is the SHA-256 hex of that same word.
        Assert.Equal(EncryptStringSHA256("admin"), Password.Get("admin"))
    End Sub

End Class
