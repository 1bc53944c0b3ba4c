Imports System
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Collection of common Crypto helper functions
''' </summary>
''' <remarks></remarks>
Module MOD_Crypt
    ' not visible by calling Module
    Private Const Password As String = "PASSWORD_PLACEHOLDER"

    Public Function CryptText(ByVal PlainText As String) As String
        Dim Password1 As String = RString(Password)
        Dim MyRijndael As New System.Security.Cryptography.AesManaged()
        Dim Salt As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Dim key As New Rfc2898DeriveBytes(Password1, Salt)

        ' Create a Rijndael object
        ' with the specified key and IV.
        MyRijndael.Key = key.GetBytes(MyRijndael.Key.Length)
        MyRijndael.IV = key.GetBytes(MyRijndael.IV.Length)

        ' Create an encryptor to perform the stream transform.
        Dim objMemStream As New MemoryStream()
        Dim objStream As New CryptoStream(objMemStream, MyRijndael.CreateEncryptor(), CryptoStreamMode.Write)

        Dim byt() As Byte = Encoding.UTF8.GetBytes(PlainText)

        ' Fill the MemoryStream with the bytes.
        objStream.Write(byt, 0, byt.Length)
        objStream.Close()

        Return Convert.ToBase64String(objMemStream.ToArray())
    End Function

    Public Function DecryptText(ByVal CryptedText As String) As String
        Dim Password1 As String = RString(Password)
        Dim Salt3 As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Dim MyRijndael As New System.Security.Cryptography.AesManaged()

        Dim key As New Rfc2898DeriveBytes(Password1, Salt3)

        ' Create a Rijndael object
        ' with the specified key and IV.
        MyRijndael.Key = key.GetBytes(MyRijndael.Key.Length)
        MyRijndael.IV = key.GetBytes(MyRijndael.IV.Length)

        ' Create a shielded "MemoryStream" instance for the decrypted data.
        Dim objMemStream As New MemoryStream()
        Dim objStream As New CryptoStream(objMemStream, MyRijndael.CreateDecryptor(), CryptoStreamMode.Write)

        ' Parse the BASE64 ALPHA-NUMERICAL string that is put in by the user into an array of bytes and put it into a local variable
        Dim byt() As Byte
        Dim PlainText As String
        Try
            byt = Convert.FromBase64String(CryptedText)

            objStream.Write(byt, 0, byt.Length)
            objStream.Close()

            ' Extract Text
            PlainText = Encoding.UTF8.GetString(objMemStream.ToArray())
        Catch
            PlainText = "*****"
        End Try
        Return PlainText
    End Function

    Private Function RString(ByVal StrIn As String) As String
        'Reverses Str
        Dim RetStr As String = ""
        Dim i As Integer

        For i = 1 To StrIn.Length
            'Uses StringLength to return total length of string
            'It starts at the end of the string and moves forward by one letter
            RetStr += StrIn(StrIn.Length - i)
        Next i

        Return RetStr
    End Function

End Module
