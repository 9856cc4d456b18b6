Friend Module Module1

    Public versionNumber As String = "3.0"
    Public minorVersionNumber As String = ""

    Public tfbSettings As TenFootClasses.ProgramSettings
    Public pop3Client As Pop3.Pop3MimeClient
    Public mailMessage() As Pop3.RxMailMessage
    Public numberOfMailsInMailbox As Integer = 0
    Public mailboxSize As Integer = 0

    Public tdesProvider As New System.Security.Cryptography.TripleDESCryptoServiceProvider

    Public Sub RegionaliseButton(ByRef myButton As Button, ByVal setting As String)
        Dim mySetting As String = tfbSettings.GetStringSetting("regionalisation/" & setting, "")
        If Not mySetting.Trim = "" Then
            myButton.Text = mySetting
        End If
    End Sub

    Public Function RegionaliseText(ByVal setting As String, ByVal DefaultValue As String) As String
        Dim mySetting As String = tfbSettings.GetStringSetting("regionalisation/" & setting, "")
        If mySetting.Trim = "" Then
            Return DefaultValue
        Else
            Return mySetting
        End If
    End Function

    Public Sub ShowHelp(ByVal HelpPage As String)
        Dim helpString As String = tfbSettings.GetStringSetting(HelpPage, "")
        If helpString = "" Then
            Exit Sub
        End If
        Dim helpForm As New Help()
        With helpForm
            .HelpText = helpString
            .ShowDialog()
            .Dispose()
        End With
    End Sub

    Public Function Encrypt(ByVal plainText As String, ByRef ciphertext As String, _
                            ByVal password As String) As Boolean
        'This function uses TripleDes to encrypt a
        'string using a password.

        Try
            Dim passwordBytes(Len(password)) As Byte  '(the +1 implied by the brackets here is necessary)
            Dim ascii As New System.Text.ASCIIEncoding
            Dim passwordHash() As Byte

            ascii.GetBytes(password, 0, password.Length, passwordBytes, 0)

            'For the encryption we use a SHA1 hash of the password
            Dim sha1 As New System.Security.Cryptography.SHA1CryptoServiceProvider
            passwordHash = sha1.ComputeHash(passwordBytes)
            Dim keyBytes(15) As Byte
            Dim vectorBytes(7) As Byte
            Dim i As Integer

            For i = 0 To 15
                keyBytes(i) = passwordHash(i)
            Next i

            For i = 0 To 7
                vectorBytes(i) = passwordHash(12 + i)
            Next i

            'We then convert the string to be encrypted to a Byte Array
            Dim utf As New System.Text.UTF8Encoding
            Dim plainTextBytes() As Byte = utf.GetBytes(plainText)

            'Encrypt
            Dim encryptor As System.Security.Cryptography.ICryptoTransform = tdesProvider.CreateEncryptor(keyBytes, vectorBytes)

            ' Create the streams used for encryption.   
            Dim msEncrypt As New System.IO.MemoryStream()
            Dim csEncrypt As New System.Security.Cryptography.CryptoStream(msEncrypt, encryptor, System.Security.Cryptography.CryptoStreamMode.Write)

            'Write all data to the crypto stream and flush it.
            csEncrypt.Write(plainTextBytes, 0, plainTextBytes.Length)
            csEncrypt.FlushFinalBlock()

            'Now get the encrypted text back!
            msEncrypt.Position = 0

            Dim myBytes(msEncrypt.Length - 1) As Byte
            msEncrypt.Read(myBytes, 0, msEncrypt.Length)
            csEncrypt.Close()

            'And convert to a string for transmission
            Dim cipherDigits As String = ""
            For i = 0 To myBytes.Length - 1
                cipherDigits &= Format(myBytes(i), "000")
            Next
            ciphertext = cipherDigits
            Return True
        Catch ex As Exception
            ciphertext = ex.Message
            Return False
        End Try

    End Function

    Public Function Decrypt(ByVal ciphertext As String, ByRef plaintext As String, _
                            ByVal password As String) As Boolean
        'This function uses TripleDes to decrypt a
        'string using a password.

        Try
            If Len(ciphertext) Mod 3 <> 0 Then
                plaintext = "Length of the cipher text is invalid"
                Return False
            End If
            Dim passwordBytes(Len(password)) As Byte  '(the +1 implied by the brackets here is necessary)
            Dim ascii As New System.Text.ASCIIEncoding
            Dim passwordHash() As Byte

            ascii.GetBytes(password, 0, password.Length, passwordBytes, 0)

            'For the decryption we use a SHA1 hash of the password
            Dim sha1 As New System.Security.Cryptography.SHA1CryptoServiceProvider
            passwordHash = sha1.ComputeHash(passwordBytes)

            'For the keys
            Dim keyBytes(15) As Byte
            Dim vectorBytes(7) As Byte
            Dim i As Integer

            For i = 0 To 15
                keyBytes(i) = passwordHash(i)
            Next i

            For i = 0 To 7
                vectorBytes(i) = passwordHash(12 + i)
            Next i

            ' Convert the ciphertext into a byte array.   
            Dim textEncryptedBytes((Len(ciphertext) / 3) - 1) As Byte
            For i = 1 To Len(ciphertext) - 2 Step 3
                textEncryptedBytes((i - 1) / 3) = CType(Mid(ciphertext, i, 3), Byte)
            Next i

            Dim utf As New System.Text.UTF8Encoding

            ' Create a decrytor to perform the stream transform.   
            Dim decryptor As System.Security.Cryptography.ICryptoTransform = tdesProvider.CreateDecryptor(keyBytes, vectorBytes)


            ' Create the streams used for decryption.   
            Dim msDecrypt As New System.IO.MemoryStream()
            Dim csDecrypt As New System.Security.Cryptography.CryptoStream(msDecrypt, decryptor, System.Security.Cryptography.CryptoStreamMode.Write)
            csDecrypt.Write(textEncryptedBytes, 0, textEncryptedBytes.Length)
            csDecrypt.FlushFinalBlock()


            ' Convert the byte array back into a UTF8 string
            msDecrypt.Position = 0
            Dim myBytes(msDecrypt.Length - 1) As Byte
            msDecrypt.Read(myBytes, 0, msDecrypt.Length)
            csDecrypt.Close()
            plaintext = utf.GetString(myBytes)
            Return True
        Catch ex As Exception
            plaintext = ex.Message
            Return False
        End Try
    End Function

End Module
