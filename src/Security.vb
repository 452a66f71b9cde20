' Turns a string into a fixed-length hex fingerprint: each public function UTF-8 encodes its
' input, runs it through one hash or keyed HMAC algorithm, and hands the raw digest to
' BytesToString for formatting. The unkeyed functions depend only on the text, while the HMAC ones
' also take a Salt string whose UTF-8 bytes become the HMAC key, so the same text with a different
' Salt gives a different result. No state is shared between calls, and the output cannot be turned
' back into the input.
Imports System.Security.Cryptography
Imports System.Text

Public Module Security

    Public Function EncryptStringMD5(ByVal PlainTextString As String) As String
        ' UTF-8 gives the same bytes for the same text on any machine, so the digest is
        ' repeatable; a Nothing argument makes GetBytes throw ArgumentNullException rather than
        ' produce a hash.
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        Dim _HashBytes() As Byte = (New MD5CryptoServiceProvider).ComputeHash(_PlainTextBytes)
        ' MD5 yields 16 bytes, so the returned string is always 32 characters.
        Return BytesToString(_HashBytes)
    End Function

    Public Function EncryptStringHMACMD5(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        ' The Salt is the HMAC key, not text appended to the input, so changing either string
        ' changes the result; HMACMD5 also gives 16 bytes, or 32 hex characters.
        Dim _HashBytes() As Byte = (New HMACMD5((New UTF8Encoding).GetBytes(Salt))).ComputeHash(_PlainTextBytes)
        Return BytesToString(_HashBytes)
    End Function

    Public Function EncryptStringHMACSHA1(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        ' HMACSHA1 gives 20 bytes, or 40 characters, the same length as EncryptStringSHA1 but a
        ' different value for the same text, so the two outputs never match each other.
        Dim _HashBytes() As Byte = (New HMACSHA1((New UTF8Encoding).GetBytes(Salt))).ComputeHash(_PlainTextBytes)
        Return BytesToString(_HashBytes)
    End Function

    Public Function EncryptStringHMACSHA256(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        Dim _HashBytes() As Byte = (New HMACSHA256((New UTF8Encoding).GetBytes(Salt))).ComputeHash(_PlainTextBytes)
        Return BytesToString(_HashBytes)
    End Function

    Public Function EncryptStringHMACSHA384(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        Dim _HashBytes() As Byte = (New HMACSHA384((New UTF8Encoding).GetBytes(Salt))).ComputeHash(_PlainTextBytes)
        Return BytesToString(_HashBytes)
    End Function

    Public Function EncryptStringHMACSHA512(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        ' Lengths follow the algorithm for keyed and unkeyed versions alike: SHA256 gives 64
        ' characters, SHA384 gives 96 and SHA512 gives 128.
        Dim _HashBytes() As Byte = (New HMACSHA512((New UTF8Encoding).GetBytes(Salt))).ComputeHash(_PlainTextBytes)
        Return BytesToString(_HashBytes)
    End Function

    Public Function EncryptStringHMACRIPEMD160(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        ' HMACRIPEMD160 gives 20 bytes, so 40 characters.
        Dim _HashBytes() As Byte = (New HMACRIPEMD160((New UTF8Encoding).GetBytes(Salt))).ComputeHash(_PlainTextBytes)
        Return BytesToString(_HashBytes)
    End Function

    Public Function EncryptStringSHA1(ByVal PlainTextString As String) As String
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        Dim _HashBytes() As Byte = (New SHA1CryptoServiceProvider).ComputeHash(_PlainTextBytes)
        Return BytesToString(_HashBytes)
    End Function

    Public Function EncryptStringSHA256(ByVal PlainTextString As String) As String
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        Dim _HashBytes() As Byte = (New SHA256CryptoServiceProvider).ComputeHash(_PlainTextBytes)
        Return BytesToString(_HashBytes)
    End Function

    Public Function EncryptStringSHA384(ByVal PlainTextString As String) As String
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        Dim _HashBytes() As Byte = (New SHA384CryptoServiceProvider).ComputeHash(_PlainTextBytes)
        Return BytesToString(_HashBytes)
    End Function

    Public Function EncryptStringSHA512(ByVal PlainTextString As String) As String
        Dim _PlainTextBytes As Byte() = (New UTF8Encoding).GetBytes(PlainTextString)
        Dim _HashBytes() As Byte = (New SHA512CryptoServiceProvider).ComputeHash(_PlainTextBytes)
        Return BytesToString(_HashBytes)
    End Function

    ''' <summary>
    ''' Each byte as two upper-case hex digits.
    ''' </summary>
    Private Function BytesToString(ByVal Bytes As Byte()) As String
        ' BitConverter joins the byte pairs with dashes, for example {171, 1, 255} becomes
        ' "AB-01-FF", and removing the dashes leaves "AB01FF"; a lower-case hex string from
        ' elsewhere will not equal it under an ordinal comparison.
        Return BitConverter.ToString(Bytes).Replace("-", "")
    End Function

End Module
