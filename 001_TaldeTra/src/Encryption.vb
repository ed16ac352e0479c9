''' <summary>
''' Offers two schemes: DPAPI through a DataProtector on the machine store, and a late-bound COM
''' component keyed by the constants below. Values must be decrypted with the same scheme that
''' encrypted them.
''' </summary>
Public Class Encryption

  ' Constants
  Private Const IMM_KEY As String = "ENCRYPTION_KEY_PLACEHOLDER"
  Private Const IMM_SEED As Integer = 40

  ' Objects
  Private m_objLogger As Logger = New Logger

#Region "Public Functions"

  ''' <summary>
  ''' Decrypts the given parameter.
  ''' </summary>
  ''' <param name="EncryptedValue">Value to decrypt.</param>
  ''' <returns>String. Decrytped value.</returns>
  Public Function Decrypt_DPAPI(ByVal EncryptedValue As String) As String

    ' Must use the same store as Encrypt_DPAPI for values to round-trip.
    Dim objProtector As New DataProtection.DataProtector(DataProtection.DataProtector.Store.USE_MACHINE_STORE)

    Try
      ' Input must be Base64. Convert.FromBase64String throws on bad text and on Nothing.
      Dim EncryptedData As Byte() = Convert.FromBase64String(EncryptedValue)
      ' UTF-8 here matches Encrypt_DPAPI.
      Return System.Text.Encoding.UTF8.GetString(objProtector.Decrypt(EncryptedData, Nothing))
    Catch ex As Exception
      Throw
    End Try

  End Function

  ''' <summary>
  '''  Encrypts the given parameter.
  ''' </summary>
  ''' <param name="strValue">Parameter to encrypt</param>
  ''' <returns>String. Encrypted value.</returns>
  Public Function Encrypt_DPAPI(ByVal strValue As String) As String

    Dim objProtector As New DataProtection.DataProtector(DataProtection.DataProtector.Store.USE_MACHINE_STORE)

    Try
      Dim UnprotectedData As Byte() = System.Text.Encoding.UTF8.GetBytes(strValue)
      Return Convert.ToBase64String(objProtector.Encrypt(UnprotectedData, Nothing))
    Catch ex As Exception
      Throw
    End Try

  End Function

  ''' <summary>
  ''' Encrypts the given parameter.
  ''' </summary>
  ''' <param name="strValue">String to encrypt</param>
  ''' <returns>Encrypted parameter</returns>
  ''' <remarks>Uses the named constants for internal key and seed values.</remarks>
  Public Function Encrypt(ByVal strValue As String) As String

    Dim objSecure As Object
    Dim strEncValue As String = String.Empty

    Try

      ' Late-bound by ProgID, so the COM component must be registered on the machine, or
      ' CreateObject throws.
      objSecure = CreateObject("immEncryption.Secure")
      ' Decrypt passes the same key and seed, and it must, for values to round-trip.
      strEncValue = objSecure.Encrypt(strValue, IMM_KEY, IMM_SEED)

    Catch ex As Exception
      Throw ex
    Finally
      objSecure = Nothing
    End Try

    Return strEncValue

  End Function

  ''' <summary>
  ''' Decrypts the given parameter.
  ''' </summary>
  ''' <param name="strValue">String to decrypt.</param>
  ''' <returns>Decrypted parameter.</returns>
  ''' <remarks>Uses the named constants for internal key and seed values.</remarks>
  Public Function Decrypt(ByVal strValue As String) As String

    Dim objSecure As Object
    Dim strDecValue As String = String.Empty

    Try

      objSecure = CreateObject("immEncryption.Secure")
      strDecValue = objSecure.Decrypt(strValue, IMM_KEY, IMM_SEED)

    Catch ex As Exception
      Throw ex
    Finally
      objSecure = Nothing
    End Try

    Return strDecValue

  End Function

#End Region 'Functions

End Class
