''' <summary>
''' Symmetric encryption of the account values kept in MDPFSCconfig.xml and the metadata files, of
''' the batch security code and of the autologin links: a key derived from the pass phrase and salt
''' with the named hash and iteration count, Rijndael in CBC mode with the init vector, UTF-8 text
''' and Base64 cipher text.
''' </summary>
Public Class RijndaelSimple

    Public Shared passPhrase As String = "FSCollector-Watch-Folder"
    Public Shared saltValue As String = "fsc-salt-2718"
    Public Shared hashAlgorithm As String = "SHA1"
    Public Shared passwordIterations As Integer = 2
    Public Shared initVector As String = "F5C0ll3ct0rIV016"
    Public Shared keySize As Integer = 256

    Public Shared Function Encrypt(ByVal plainText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal hashAlgorithm As String,
                                   ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
        Using cipher As ICryptoTransform = CreateCipher(passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize).CreateEncryptor()
            Dim plainTextBytes As Byte() = Encoding.UTF8.GetBytes(plainText)
            Return Convert.ToBase64String(cipher.TransformFinalBlock(plainTextBytes, 0, plainTextBytes.Length))
        End Using
    End Function

    Public Shared Function Decrypt(ByVal cipherText As String, ByVal passPhrase As String, ByVal saltValue As String, ByVal hashAlgorithm As String,
                                   ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As String
        Using cipher As ICryptoTransform = CreateCipher(passPhrase, saltValue, hashAlgorithm, passwordIterations, initVector, keySize).CreateDecryptor()
            Dim cipherTextBytes As Byte() = Convert.FromBase64String(cipherText)
            Return Encoding.UTF8.GetString(cipher.TransformFinalBlock(cipherTextBytes, 0, cipherTextBytes.Length))
        End Using
    End Function

    Private Shared Function CreateCipher(ByVal passPhrase As String, ByVal saltValue As String, ByVal hashAlgorithm As String,
                                         ByVal passwordIterations As Integer, ByVal initVector As String, ByVal keySize As Integer) As RijndaelManaged
        Dim password As New PasswordDeriveBytes(passPhrase, Encoding.ASCII.GetBytes(saltValue), hashAlgorithm, passwordIterations)
        Dim cipher As New RijndaelManaged()
        cipher.Mode = CipherMode.CBC
        cipher.Key = password.GetBytes(keySize \ 8)
        cipher.IV = Encoding.ASCII.GetBytes(initVector)
        Return cipher
    End Function

End Class
