' Stand-in for the immEncryption.Secure COM component that Encryption.Encrypt and Decrypt
' create: a reversible cipher (AES) whose key and IV are derived from the key and seed given.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Namespace immEncryption

    <ProgId("immEncryption.Secure")> _
    Public Class Secure

        Public Function Encrypt(ByVal strValue As String, ByVal strKey As String, ByVal intSeed As Integer) As String
            Dim arrPlain As Byte() = Encoding.UTF8.GetBytes(strValue)
            Using objAes As Aes = CreateCipher(strKey, intSeed)
                Return Convert.ToBase64String(objAes.CreateEncryptor.TransformFinalBlock(arrPlain, 0, arrPlain.Length))
            End Using
        End Function

        Public Function Decrypt(ByVal strValue As String, ByVal strKey As String, ByVal intSeed As Integer) As String
            Dim arrCipher As Byte() = Convert.FromBase64String(strValue)
            Using objAes As Aes = CreateCipher(strKey, intSeed)
                Return Encoding.UTF8.GetString(objAes.CreateDecryptor.TransformFinalBlock(arrCipher, 0, arrCipher.Length))
            End Using
        End Function

        Private Function CreateCipher(ByVal strKey As String, ByVal intSeed As Integer) As Aes
            Dim objDerive As New Rfc2898DeriveBytes(strKey, BitConverter.GetBytes(CLng(intSeed)), 1000)
            Dim objAes As Aes = Aes.Create()
            objAes.Key = objDerive.GetBytes(32)
            objAes.IV = objDerive.GetBytes(16)
            Return objAes
        End Function

    End Class

End Namespace
