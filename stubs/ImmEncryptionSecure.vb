' Stand-in for the immEncryption.Secure COM component, which cannot be had here. CreateObject
' finds this class by its ProgId. Encrypt gives printable (Base64) cipher text under the key and
' seed; only the same key and seed turn it back into the text.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Namespace immEncryption

    <ProgId("immEncryption.Secure")>
    Public Class Secure

        Public Function Encrypt(ByVal strValue As String, ByVal strKey As String, ByVal intSeed As Integer) As String
            Using objAes As Aes = CreateAes(strKey, intSeed)
                Dim arrPlain As Byte() = Encoding.UTF8.GetBytes(strValue)
                Return Convert.ToBase64String(objAes.CreateEncryptor.TransformFinalBlock(arrPlain, 0, arrPlain.Length))
            End Using
        End Function

        Public Function Decrypt(ByVal strValue As String, ByVal strKey As String, ByVal intSeed As Integer) As String
            Using objAes As Aes = CreateAes(strKey, intSeed)
                Dim arrCipher As Byte() = Convert.FromBase64String(strValue)
                Return Encoding.UTF8.GetString(objAes.CreateDecryptor.TransformFinalBlock(arrCipher, 0, arrCipher.Length))
            End Using
        End Function

        ''' <summary>
        ''' The key and the initialisation vector both come from the key and seed.
        ''' </summary>
        Private Function CreateAes(ByVal strKey As String, ByVal intSeed As Integer) As Aes
            Dim objAes As Aes = Aes.Create
            Using objHash As SHA256 = SHA256.Create
                objAes.Key = objHash.ComputeHash(Encoding.UTF8.GetBytes(strKey & ":" & intSeed.ToString))
                objAes.IV = objHash.ComputeHash(Encoding.UTF8.GetBytes(intSeed.ToString & ":" & strKey)).Take(16).ToArray
            End Using
            Return objAes
        End Function

    End Class

End Namespace
