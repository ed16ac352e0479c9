Imports System.Security.Cryptography

Namespace Global.DataProtection

    ''' <summary>
    ''' Protects bytes with DPAPI through ProtectedData. The machine store lets any account on this
    ''' machine decrypt what another encrypted, so the editor and the service share the passwords
    ''' of the INI file.
    ''' </summary>
    Public Class DataProtector

        Public Enum Store
            USE_MACHINE_STORE = 1
        End Enum

        Private m_objScope As DataProtectionScope

        Public Sub New(ByVal tempStore As Store)
            m_objScope = DataProtectionScope.LocalMachine
        End Sub

        Public Function Encrypt(ByVal plainText As Byte(), ByVal optionalEntropy As Byte()) As Byte()
            Return ProtectedData.Protect(plainText, optionalEntropy, m_objScope)
        End Function

        Public Function Decrypt(ByVal cipherText As Byte(), ByVal optionalEntropy As Byte()) As Byte()
            Return ProtectedData.Unprotect(cipherText, optionalEntropy, m_objScope)
        End Function

    End Class

End Namespace
