Imports System.Security.Cryptography

Namespace Global.DataProtection

    ''' <summary>
    ''' Protects data with the machine's or the current user's key (DPAPI).
    ''' </summary>
    Public Class DataProtector

        Public Enum Store
            USE_USER_STORE
            MACHINE_STORE
        End Enum

        Private m_enmScope As DataProtectionScope

        ''' <summary>
        ''' Any value but MACHINE_STORE, USE_USER_STORE included, selects the current user's key, so
        ''' only that account can decrypt; MACHINE_STORE lets any account on this machine do so.
        ''' </summary>
        Public Sub New(ByVal enmStore As Store)
            If enmStore = Store.MACHINE_STORE Then
                m_enmScope = DataProtectionScope.LocalMachine
            Else
                m_enmScope = DataProtectionScope.CurrentUser
            End If
        End Sub

        ''' <summary>
        ''' Decrypt needs the same entropy bytes and a DataProtector of the same Store, on the same
        ''' machine (and user, for the user store).
        ''' </summary>
        Public Function Encrypt(ByVal arrPlainText As Byte(), ByVal arrEntropy As Byte()) As Byte()
            Return ProtectedData.Protect(arrPlainText, arrEntropy, m_enmScope)
        End Function

        ''' <summary>
        ''' Unprotect raises a CryptographicException when the entropy, scope, user or machine
        ''' differs from the one used to encrypt.
        ''' </summary>
        Public Function Decrypt(ByVal arrCipherText As Byte(), ByVal arrEntropy As Byte()) As Byte()
            Return ProtectedData.Unprotect(arrCipherText, arrEntropy, m_enmScope)
        End Function

    End Class

End Namespace
