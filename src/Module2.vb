' Round-trips a string through windows-1250 bytes converted to UTF-8, so characters that code page
' cannot represent come back altered by the encoder's default fallback.
Imports System.Text

Module Module2

    Public Function Win2UTF8(ByVal _par As String) As String

        Dim Win As Encoding = Encoding.GetEncoding("windows-1250")
        Dim UTF As Encoding = Encoding.UTF8

        Dim UTF8Bytes() As Byte = Win.GetBytes(_par)
        Dim Win2UTF8Bytes() As Byte = Encoding.Convert(Win, UTF, UTF8Bytes)
        Dim theString As String = Encoding.UTF8.GetString(Win2UTF8Bytes)

        Win2UTF8 = theString
    End Function

End Module
