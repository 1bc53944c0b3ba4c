Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Module MOD_Crypt

    ' This password is used to encrypt sensitive data.
    ' Password is Chars reversed, for extra protection.
    Const Password As String = "<encryption-password>"


    ' Encrypt any Text with above Password using AES
    Function CryptText(ByVal PlainText As String) As String
        Dim EncryptedText As byte()
		Dim Salts As byte()
        Dim CryptedText As String
        Dim cs As CryptoStream
        Dim ms As MemoryStream
        Dim PasswordReversed As String = Rstring(Password)
        Dim AES As AesManaged = New AesManaged

        ' Generate the Salts
        Salts = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}

        ' Create Key
        Dim Key As Rfc2898DeriveBytes = _
            New Rfc2898DeriveBytes(PasswordReversed, Salts)

        AES.Key = Key.GetBytes(AES.Key.Length)
        ' Create IV
        AES.IV = Key.GetBytes(AES.IV.Length)

        ' Create Encryptor Stream
        ms = New MemoryStream
        cs = New CryptoStream(ms, _
        AES.CreateEncryptor, CryptoStreamMode.Write)

        ' Save Data
        EncryptedText = Encoding.UTF8.GetBytes(PlainText)
        cs.Write(EncryptedText, 0, EncryptedText.Length)
        cs.Close()

        ' Return Crypted Text in a string suitable for clear-text storage
        CryptedText = Convert.ToBase64String(ms.ToArray)
        Return CryptedText
    End Function

    ' Decrypt an encrypted Text with above Password using AES
    Public Function DecryptText(ByVal CryptedText As String) As String
        Dim EncryptedText As Byte()
		Dim Salts As Byte()
        Dim PlainText As String
        Dim cs As CryptoStream
        Dim ms As MemoryStream
        Dim PasswordReversed As String = Rstring(Password)
        Dim AES As AesManaged = New AesManaged

        ' Generate the Salts
        Salts = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}

        ' Create Key
        Dim Key As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(PasswordReversed, Salts)
        AES.Key = Key.GetBytes(AES.Key.Length)

        ' Create IV
        AES.IV = Key.GetBytes(AES.IV.Length)

        ' Create Decryptor Stream
        ms = New MemoryStream
        cs = New CryptoStream(ms, _
            AES.CreateDecryptor, CryptoStreamMode.Write)

        ' Save Data
        Try
            EncryptedText = Convert.FromBase64String(CryptedText)
            cs.Write(EncryptedText, 0, EncryptedText.Length)
            cs.Close()

            ' Return Decrypted Text in clear object
            PlainText = Encoding.UTF8.GetString(ms.ToArray)
        Catch ex As Exception
            PlainText = "*****"
        End Try
        Return PlainText
    End Function

    ' Return a Reversed String
    Private Function Rstring(ByVal StrIn As String) As String
        Dim R As String = ""
        Dim I, N As Integer
        N = StrIn.Length
        For I = 1 To N
            R = R & StrIn.Chars(N - I)
        Next
        Rstring = R
    End Function

End Module
