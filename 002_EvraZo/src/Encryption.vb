''' <summary>
''' Holds two schemes: the legacy COM calls with a fixed key and seed, and the DPAPI pair the
''' Database class uses for the stored password.
''' </summary>
Public Class Encryption

    'constants for old (depr.) encryption library
    Private Const IMM_KEY As String = "<IMM_KEY>"
    ''' <summary>
    ''' Encrypt and Decrypt both pass this same key and seed to the COM object.
    ''' </summary>
    Private Const IMM_SEED As Integer = 40
    Private m_objLogger As New Logger

    Public Function Encrypt(ByVal strValue As String) As String
        'this is older version of encrypt.  It is kept here
        'because the DB Password is hidden with the UI using this
        'method.

        Dim objIMM As Object
        Dim strReturnValue As String = String.Empty

        Try
            ' Late-bound COM by ProgID, so the component must be registered on the machine.
            ' Failures are logged as 400 and rethrown.
            objIMM = CreateObject("immEncryption.Secure")
            strReturnValue = objIMM.Encrypt(strValue, IMM_KEY, IMM_SEED)

        Catch ex As Exception
            m_objLogger.LogError(400, ex.ToString)
            Throw ex
        Finally
            objIMM = Nothing
        End Try

        Return strReturnValue
    End Function

    Public Function Decrypt(ByVal strValue As String) As String
        'this is older version of decrypt.  It is kept here
        'because the DB Password is hidden with the UI using this
        'method.

        Dim objIMM As Object
        Dim strReturnValue As String = String.Empty

        Try
            objIMM = CreateObject("immEncryption.Secure")
            strReturnValue = objIMM.Decrypt(strValue, IMM_KEY, IMM_SEED)

        Catch ex As Exception
            m_objLogger.LogError(401, ex.ToString)
            Throw ex
        Finally
            objIMM = Nothing
        End Try

        Return strReturnValue
    End Function

    'new Decrypt/Encrypt mechanism for config file.
    'Above code is only kept for legacy purposes.
    Public Function Decrypt_DPAPI(ByVal EncryptedValue As String) As String
        Dim prot As New DataProtection.DataProtector(DataProtection.DataProtector.Store.USE_MACHINE_STORE)

        Try
            ' The input must be Base64 as produced by Encrypt_DPAPI. Any other text throws a
            ' FormatException to the caller.
            Dim encrbytes() As Byte = Convert.FromBase64String(EncryptedValue)
            Return System.Text.Encoding.UTF8.GetString(prot.Decrypt(encrbytes, Nothing))
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace.
            Throw
        End Try
    End Function

    Public Function Encrypt_DPAPI(ByVal strValue As String) As String
        Dim prot As New DataProtection.DataProtector(DataProtection.DataProtector.Store.USE_MACHINE_STORE)
        Try
            ' This must match the UTF-8 decoding in Decrypt_DPAPI.
            Dim decrbytes() As Byte = System.Text.Encoding.UTF8.GetBytes(strValue)
            Return Convert.ToBase64String(prot.Encrypt(decrbytes, Nothing))
        Catch ex As Exception
            Throw
        End Try
    End Function
End Class
