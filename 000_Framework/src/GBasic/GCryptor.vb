Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace GBasic

    ''' <summary>
    ''' Encrypts and decrypts script files (.jpa). The cipher is this framework's own: AES with a key
    ''' derived from the coding type, the random IV written before the data.
    ''' </summary>
    Public Class GCryptor

        ''' <summary>
        ''' The 32-byte SHA-256 digest, fixed at construction, serves as an AES-256 key; the same
        ''' coding type always yields the same key, so a file decrypts only with an instance built
        ''' from the type it was encrypted with.
        ''' </summary>
        Private ReadOnly mKey As Byte()

        Public Sub New(ByVal codingType As Integer)
            Using sha As SHA256 = SHA256.Create()
                mKey = sha.ComputeHash(Encoding.UTF8.GetBytes("GCryptor coding type " & codingType))
            End Using
        End Sub

        Public Function EncryptFile(ByVal source As String, ByVal destination As String) As Boolean
            Return Transform(source, destination, True)
        End Function

        Public Function DecryptFile(ByVal source As String, ByVal destination As String) As Boolean
            Return Transform(source, destination, False)
        End Function

        Private Function Transform(ByVal source As String, ByVal destination As String, ByVal encrypt As Boolean) As Boolean
            Try
                ' The whole source is read into memory before FileMode.Create empties the
                ' destination, so both may name the same file.
                Dim data As Byte() = File.ReadAllBytes(SqlStandIn.SqliteDb.NativePath(source))
                Using output As New FileStream(SqlStandIn.SqliteDb.NativePath(destination), FileMode.Create)
                    If encrypt Then
                        Using aes As Aes = Aes.Create()
                            aes.Key = mKey
                            ' The random IV from Aes.Create is written in clear ahead of the
                            ' ciphertext; Decrypt takes these first 16 bytes back as its IV.
                            output.Write(aes.IV, 0, aes.IV.Length)
                            ' Ending this Using flushes the final padded block; without it the
                            ' output would be short and fail to decrypt.
                            Using cs As New CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write)
                                cs.Write(data, 0, data.Length)
                            End Using
                        End Using
                    Else
                        Decrypt(data, output)
                    End If
                End Using
                Return True
            Catch ex As Exception
                ' Any failure, a wrong key's padding error included, is reported under the method
                ' name matching the direction.
                GBGlobal.GB.Error.InitWithString(ex.Message, GDeclaration.EErrorLevel.EError, "GCryptor", If(encrypt, "EncryptFile", "DecryptFile"), source)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The text (UTF-8) of a file in this coding, for GSQLServer.CreateDatabase; False when the
        ''' file is not in it (it does not decrypt to text).
        ''' </summary>
        Friend Function DecryptText(ByVal source As String, ByRef text As String) As Boolean
            ' This read sits outside the Try, so a missing or unreadable file throws to the caller
            ' instead of returning False.
            Dim data As Byte() = File.ReadAllBytes(SqlStandIn.SqliteDb.NativePath(source))
            Try
                Using plain As New MemoryStream
                    Decrypt(data, plain)
                    plain.Position = 0
                    ' The throwing UTF-8 decoder raises an ArgumentException on invalid bytes,
                    ' which the Catch turns into False.
                    text = New StreamReader(plain, New UTF8Encoding(False, True)).ReadToEnd()
                End Using
                Return True
            Catch ex As Exception When TypeOf ex Is CryptographicException OrElse TypeOf ex Is ArgumentException
                Return False
            End Try
        End Function

        Private Sub Decrypt(ByVal data As Byte(), ByVal output As Stream)
            Using aes As Aes = Aes.Create()
                aes.Key = mKey
                ' Data shorter than 16 bytes gives an IV of the wrong length, and setting it
                ' throws.
                aes.IV = data.Take(16).ToArray()
                ' leaveOpen True keeps the caller's stream usable afterwards; DecryptText rewinds
                ' and reads its MemoryStream.
                Using cs As New CryptoStream(output, aes.CreateDecryptor(), CryptoStreamMode.Write, True)
                    cs.Write(data, 16, data.Length - 16)
                End Using
            End Using
        End Sub

    End Class

End Namespace
