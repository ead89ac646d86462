Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The symmetric cipher of the licence and licence request files, and the pixel swap of their
''' shuffled images.
''' </summary>
Module Encryption
    Public Enum CryptoAction
        ActionEncrypt = 1
        ActionDecrypt = 2
    End Enum

    ''' <summary>
    ''' A 256-bit key: the SHA-256 hash of the passphrase.
    ''' </summary>
    Public Function CreateKey(ByVal strPassword As String) As Byte()
        Using sha As SHA256 = SHA256.Create()
            Return sha.ComputeHash(Encoding.UTF8.GetBytes(strPassword))
        End Using
    End Function

    ''' <summary>
    ''' A 128-bit initialization vector: 16 bytes of the passphrase's SHA-512 hash.
    ''' </summary>
    Public Function CreateIV(ByVal strPassword As String) As Byte()
        Dim bytIV(15) As Byte
        Using sha As SHA512 = SHA512.Create()
            Array.Copy(sha.ComputeHash(Encoding.UTF8.GetBytes(strPassword)), 32, bytIV, 0, 16)
        End Using
        Return bytIV
    End Function

    ''' <summary>
    ''' Writes strOutputFile as the AES (CBC) encryption or decryption of strInputFile.
    ''' </summary>
    Public Sub EncryptOrDecryptFile(ByVal strInputFile As String, ByVal strOutputFile As String,
                                    ByVal bytKey() As Byte, ByVal bytIV() As Byte, ByVal Direction As CryptoAction)
        Using fsInput As New FileStream(strInputFile, FileMode.Open, FileAccess.Read),
              fsOutput As New FileStream(strOutputFile, FileMode.Create, FileAccess.Write),
              cspRijndael As New RijndaelManaged()
            Dim transform As ICryptoTransform
            If Direction = CryptoAction.ActionEncrypt Then
                transform = cspRijndael.CreateEncryptor(bytKey, bytIV)
            Else
                transform = cspRijndael.CreateDecryptor(bytKey, bytIV)
            End If
            Using csCryptoStream As New CryptoStream(fsOutput, transform, CryptoStreamMode.Write)
                fsInput.CopyTo(csCryptoStream)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Exchanges the pixels at linear indexes i and n (index = y * Width + x).
    ''' </summary>
    Public Sub swap(ByVal bmp As Bitmap, ByVal i As Integer, ByVal n As Integer)
        Dim pixel As Color = bmp.GetPixel(i Mod bmp.Width, i \ bmp.Width)
        bmp.SetPixel(i Mod bmp.Width, i \ bmp.Width, bmp.GetPixel(n Mod bmp.Width, n \ bmp.Width))
        bmp.SetPixel(n Mod bmp.Width, n \ bmp.Width, pixel)
    End Sub
End Module
