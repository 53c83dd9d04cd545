' Builds a key from a point id and a sensor id by appending a fixed salt and hashing the combined
' text with MD5.
Imports System.Security.Cryptography
Imports System.Text

Public Class VerificadorPunto

    Private Function EncryptMD5(ByVal cleanString As String) As String
        Dim clearBytes As [Byte]()
        clearBytes = New UnicodeEncoding().GetBytes(cleanString)

        Dim hashedBytes As [Byte]()
        hashedBytes = DirectCast(CryptoConfig.CreateFromName("MD5"), HashAlgorithm).ComputeHash(clearBytes)

        Dim hashedText As String
        ' The 16-byte digest becomes 47 characters of uppercase hex pairs joined by hyphens.
        hashedText = BitConverter.ToString(hashedBytes)

        Return hashedText
    End Function

    Public Function GenKey(ByVal idPunto As Long, ByVal idSensor As String) As String
        Dim hash As String = idPunto.ToString + idSensor + "GENKEY_SALT_PLACEHOLDER"
        hash = EncryptMD5(hash)

        Return hash
    End Function

End Class
