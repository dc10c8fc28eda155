' Decrypts Base64 cipher text. PBKDF2 with the fixed salt and 10000 iterations derives 32 key
' bytes, then the next 16 as IV, for RijndaelManaged's default CBC mode with PKCS7 padding. A
' wrong password normally throws when the padding is removed.
Imports System.Security.Cryptography
Imports System.Text

Public Class Rijndael
    Private Shared ReadOnly Salt As Byte() = Encoding.UTF8.GetBytes("JalteVex-Rijndael-Salt")

    Public Function DecryptString(ByVal cipherText As String, ByVal password As String) As String
        Dim data As Byte() = Convert.FromBase64String(cipherText)
        Using derived As New Rfc2898DeriveBytes(password, Salt, 10000), cipher As New RijndaelManaged()
            ' Key and IV come from successive GetBytes calls, so the encrypting side must draw
            ' them in the same order.
            Using decryptor As ICryptoTransform = cipher.CreateDecryptor(derived.GetBytes(32), derived.GetBytes(16))
                Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, data.Length))
            End Using
        End Using
    End Function
End Class
