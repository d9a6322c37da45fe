Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts text with AES; EncryptText gives Base64 text with its IV in front, and DecryptText
''' gives the original text back.
''' </summary>
Public Class Crypto
    Private Shared ReadOnly m_Key As Byte() = New Rfc2898DeriveBytes("Telbebex.Common.Crypto", Encoding.UTF8.GetBytes("CommonModule"), 1000).GetBytes(32)

    Public Shared Function EncryptText(ByVal text As String) As String
        Using aes As Aes = Aes.Create()
            aes.Key = m_Key
            aes.GenerateIV()
            Using output As New MemoryStream()
                output.Write(aes.IV, 0, aes.IV.Length)
                Using cs As New CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write)
                    Dim data As Byte() = Encoding.UTF8.GetBytes(If(text, String.Empty))
                    cs.Write(data, 0, data.Length)
                End Using
                Return Convert.ToBase64String(output.ToArray())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Text that was never encrypted (Nothing or empty) gives an empty string.
    ''' </summary>
    Public Shared Function DecryptText(ByVal text As String) As String
        If String.IsNullOrEmpty(text) Then Return String.Empty
        Dim data As Byte() = Convert.FromBase64String(text)
        Using aes As Aes = Aes.Create()
            aes.Key = m_Key
            Dim iv(aes.BlockSize \ 8 - 1) As Byte
            Array.Copy(data, iv, iv.Length)
            aes.IV = iv
            Using cs As New CryptoStream(New MemoryStream(data, iv.Length, data.Length - iv.Length), aes.CreateDecryptor(), CryptoStreamMode.Read)
                Using reader As New StreamReader(cs, Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Using
        End Using
    End Function
End Class
