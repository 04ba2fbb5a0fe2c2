' Symmetrically encrypts strings to Base64 text and decrypts them back. Encrypt and Decrypt each
' derive the same 32-byte key from the class's shared password and salt with PasswordDeriveBytes
' (SHA1, two iterations) and use the same fixed IV in CBC mode. Any change to these values or
' parameters in one method must be mirrored in the other, and the change leaves previously stored
' ciphertext unreadable.
Imports System
Imports System.IO
Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Public Class Encryption
    Private Shared _salt As [String] = "SALT_PLACEHOLDER"

    ''' <summary>
    ''' Its ASCII bytes are the CBC initialisation vector, which must be exactly 16 bytes for
    ''' Rijndael's default 128-bit block.
    ''' </summary>
    Private Shared _vector As [String] = "IV_PLACEHOLDER16"
    Private Shared _pass As [String] = "PASSWORD_PLACEHOLDER"

    Public Shared Function Encrypt(plainText As [String]) As [String]
        Dim hashAlgorithm As [String] = "SHA1", passIterations As Integer = 2, keySize As Integer = 256

        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(_vector)
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(_salt)
        Dim plainTextBytes As Byte() = Encoding.UTF8.GetBytes(plainText)

        Dim password As New PasswordDeriveBytes(_pass, saltValueBytes, hashAlgorithm, passIterations)
        ' 256 \ 8 = 32 key bytes, which gives a 256-bit key.
        Dim keyBytes As Byte() = password.GetBytes(keySize \ 8)
        Dim rijndael As New RijndaelManaged()
        rijndael.Mode = CipherMode.CBC

        Dim encryptor As ICryptoTransform = rijndael.CreateEncryptor(keyBytes, initVectorBytes)
        Dim memStream As New MemoryStream()
        Dim cryptoStream As New CryptoStream(memStream, encryptor, CryptoStreamMode.Write)

        cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        ' Writes the padded final block. The default PKCS7 padding rounds output up to whole
        ' 16-byte blocks, so 5 input bytes give 16 cipher bytes, which is 24 Base64 characters.
        cryptoStream.FlushFinalBlock()

        Dim cipherTextBytes As Byte() = memStream.ToArray()

        memStream.Close()
        cryptoStream.Close()

        Return Convert.ToBase64String(cipherTextBytes)
    End Function

    Public Shared Function Decrypt(cipherText As [String]) As [String]

        Dim hashAlgorithm As [String] = "SHA1", passIterations As Integer = 2, keySize As Integer = 256

        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(_vector)
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(_salt)
        Dim cipherTextBytes As Byte() = Convert.FromBase64String(cipherText)

        Dim password As New PasswordDeriveBytes(_pass, saltValueBytes, hashAlgorithm, passIterations)
        Dim keyBytes As Byte() = password.GetBytes(keySize \ 8)
        Dim rijndael As New RijndaelManaged()
        rijndael.Mode = CipherMode.CBC

        Dim decryptor As ICryptoTransform = rijndael.CreateDecryptor(keyBytes, initVectorBytes)
        Dim memStream As New MemoryStream(cipherTextBytes)
        Dim cryptoStream As New CryptoStream(memStream, decryptor, CryptoStreamMode.Read)

        ' Padding only ever adds bytes, so a buffer the size of the ciphertext always holds the
        ' plaintext; decryptedByteCount marks where the real data ends.
        Dim plainTextBytes As Byte() = New Byte(cipherTextBytes.Length - 1) {}
        Dim decryptedByteCount As Integer = 0
        ' Read can return fewer bytes than requested, so it is repeated until it returns 0.
        Dim bytesRead As Integer = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)
        While bytesRead > 0
            decryptedByteCount += bytesRead
            bytesRead = cryptoStream.Read(plainTextBytes, decryptedByteCount, plainTextBytes.Length - decryptedByteCount)
        End While
        memStream.Close()
        cryptoStream.Close()

        Return Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)
    End Function
End Class
