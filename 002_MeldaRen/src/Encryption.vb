''' <summary>
''' Wraps two encryption schemes behind string-in, string-out methods. Encrypt and Decrypt create
''' the "immEncryption.Secure" COM object through late binding on every call and pass the value with
''' the class's fixed key and seed constants. On failure they write error code 400 or 401 through
''' their own Logger instance and rethrow. Encrypt_DPAPI turns text into ASCII bytes, protects them
''' with a machine-store DataProtector and returns Base64. Decrypt_DPAPI reverses those steps in the
''' opposite order, and exceptions from this pair propagate without being logged.
''' </summary>
Public Class Encryption

    Private Const IMM_KEY As String = "YOUR_ENCRYPTION_KEY"
    Private Const IMM_SEED As Integer = 40

    Private m_objLogger As New Logger

    Public Function Encrypt(ByVal strValue As String) As String

        Dim objencryption As Object
        Dim s As String = String.Empty

        Try

            objencryption = CreateObject("immEncryption.Secure")
            s = objencryption.Encrypt(strValue, IMM_KEY, IMM_SEED)

        Catch ex As Exception

            m_objLogger.LogError(400, ex.ToString)
            Throw ex

        Finally

            objencryption = Nothing

        End Try

        Encrypt = s

    End Function

    Public Function Decrypt(ByVal strValue As String) As String

        Dim objencryption As Object
        Dim s As String = String.Empty

        Try

            objencryption = CreateObject("immEncryption.Secure")
            s = objencryption.Decrypt(strValue, IMM_KEY, IMM_SEED)

        Catch ex As Exception

            m_objLogger.LogError(401, ex.ToString)
            Throw ex

        Finally

            objencryption = Nothing

        End Try

        Decrypt = s

    End Function

    Public Function Decrypt_DPAPI(ByVal EncryptedValue As String) As String

        Dim dpStore As DataProtection.DataProtector = New DataProtection.DataProtector(DataProtection.DataProtector.Store.MACHINE_STORE)

        Try

            Dim arrByteDecrypt As Byte() = Convert.FromBase64String(EncryptedValue)
            Decrypt_DPAPI = System.Text.Encoding.ASCII.GetString(dpStore.Decrypt(arrByteDecrypt, Nothing))

        Catch ex As Exception
            Throw
        End Try


    End Function

    Public Function Encrypt_DPAPI(ByVal strValue As String) As String

        Dim dpStore As DataProtection.DataProtector = New DataProtection.DataProtector(DataProtection.DataProtector.Store.MACHINE_STORE)
        Dim arrByteEncrypt As Byte()

        Try

            arrByteEncrypt = System.Text.Encoding.ASCII.GetBytes(strValue)
            Encrypt_DPAPI = Convert.ToBase64String(dpStore.Encrypt(arrByteEncrypt, Nothing))

        Catch ex As Exception
            Throw
        End Try


    End Function
End Class
