Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class Encryption

    ''' <summary>
    ''' Derives a key from passPhrase and the ASCII salt with PasswordDeriveBytes, encrypts the
    ''' UTF-8 bytes of passtext with Rijndael in CBC mode and returns the ciphertext as Base64;
    ''' Decrypt reverses it only when it is given the same passphrase, salt, hash name, iteration
    ''' count, IV and key size.
    ''' </summary>
    Public Function Encrypt(ByVal passtext As String, ByVal passPhrase As String, ByVal saltV As String, ByVal hashstring As String, ByVal Iterations As Integer, ByVal initVect As String, ByVal keysize As Integer) As String

        Try

            Dim initVectorBytes As Byte()
            ' The IV is the ASCII bytes of initVect; with Rijndael's default 128-bit block it must
            ' be 16 bytes, otherwise CreateEncryptor throws and the method returns an empty
            ' string.
            initVectorBytes = Encoding.ASCII.GetBytes(initVect)
            Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltV)
            Dim plainTextBytes As Byte() = Encoding.UTF8.GetBytes(passtext)
            Dim password As New PasswordDeriveBytes(passPhrase, saltValueBytes, hashstring, Iterations)
            ' keysize is in bits, so 256 asks for 32 key bytes; the result must be a length
            ' Rijndael accepts (16, 24 or 32 bytes).
            Dim keyBytes As Byte() = password.GetBytes(CInt(keysize / 8))
            Dim symmetricKey As New RijndaelManaged() With {
                .Mode = CipherMode.CBC
            }
            Dim encryptor As Security.Cryptography.ICryptoTransform = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)
            Dim memoryStream As New MemoryStream()
            Dim cryptoStream As New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
            cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
            ' FlushFinalBlock pads and writes the last block, so the ToArray call below sees the
            ' whole ciphertext.
            cryptoStream.FlushFinalBlock()
            Dim cipherTextBytes As Byte() = memoryStream.ToArray()
            memoryStream.Close()
            cryptoStream.Close()
            Dim cipherText As String = Convert.ToBase64String(cipherTextBytes)
            Return cipherText

        Catch ex As Exception
            ' Errors are shown only when the global log level equals Info, compared
            ' case-insensitively; in every case the caller just gets an empty string.
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error occured while doing encryption" & ex.Message, logger.WarningMessage)
                Showmsgwindow("Error encrypt:" & ex.StackTrace, logger.WarningMessage)
            End If
            Return ""
        End Try

    End Function

    Public Function Decrypt(ByVal cipherText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal hashAlgorithm As String, ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
        Try
            Dim initVectorBytes As Byte()
            initVectorBytes = Encoding.ASCII.GetBytes(initVector)

            Dim saltValueBytes As Byte()
            saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
            Dim cipherTextBytes As Byte() = Convert.FromBase64String(cipherText)
            Dim password As PasswordDeriveBytes = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
            Dim keyBytes As Byte() = password.GetBytes(CInt(keySize / 8))
            Dim symmetricKey As RijndaelManaged = New RijndaelManaged()
            symmetricKey.Mode = CipherMode.CBC
            Dim decryptor As Security.Cryptography.ICryptoTransform = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)
            Dim memoryStream As MemoryStream = New MemoryStream(cipherTextBytes)
            Dim cryptoStream As CryptoStream = New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)
            ' VB sizes arrays by upper bound, so the buffer holds cipherTextBytes.Length + 1
            ' bytes, and only the decryptedByteCount bytes actually read are turned back into
            ' text.
            Dim plainTextBytes(cipherTextBytes.Length) As Byte
            Dim decryptedByteCount As Integer = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)
            memoryStream.Close()
            cryptoStream.Close()
            Dim plainText As String = Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)
            Return plainText
        Catch ex As Exception
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error occured while decryption" & ex.Message, logger.WarningMessage)
                Showmsgwindow("Error-Decrypt:" & ex.StackTrace, logger.WarningMessage)
            End If
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Shifts each character code by 100: codes below 128 go up and codes above 128 go down, so 'A'
    ''' (65) becomes 165, and running the result through again turns 165 back into 65.
    ''' </summary>
    Public Function SimpleEncrypt(ByVal TheText As String) As String
        Try
            Dim CryptChar As String = Nothing
            Dim I As Integer = 0
            For I = 1 To TheText.Length
                If Convert.ToInt32(TheText(I - 1)) < 128 Then
                    CryptChar = Convert.ToString(Convert.ToInt32(TheText(I - 1)) + 100)
                ElseIf Convert.ToInt32(TheText(I - 1)) > 128 Then
                    CryptChar = Convert.ToString(Convert.ToInt32(TheText(I - 1)) - 100)
                End If
                ' Replaces the character at I - 1 in place; the length does not change, so the
                ' loop bound fixed at the start still matches.
                TheText = TheText.Remove(I - 1, 1).Insert(I - 1, ChrW(CInt(CryptChar)).ToString())
            Next
            Return TheText
        Catch ex As Exception
            If StrComp(gEvdezaLogLevel, "Info", CompareMethod.Text) = 0 Then
                Showmsgwindow("Error occured while simple Encrypt" & ex.Message, logger.WarningMessage)
                Showmsgwindow("Error-Decrypt:" & ex.StackTrace, logger.WarningMessage)
            End If
        End Try

    End Function
End Class
