Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Verschlüsselung für alle Programme: Texte (Passwörter in Dateien, Tabellen und Config.ini) mit 3DES,
''' Dateien mit AES. Die Programme PrireDor und SafeUpload rufen die Dateifunktionen als Datacrypt,
''' SafeUpload die Textfunktionen als Crypto3Des(Schlüssel) auf (Aliase in deren Projektdateien).
''' Verschlüsselte Dateien bekommen die Endung .cyneren, beim Entschlüsseln fällt die letzte Endung weg
''' (.cyneren oder .dinob).
''' </summary>
Public Class clsCrypt
    Private Const strAESKey As String = "<AES_KEY>"
    Private Const strExtension As String = ".cyneren"

    ''' <summary>True, sobald eine Datei nicht ver- oder entschlüsselt werden konnte. Wird nicht zurückgesetzt.</summary>
    Public Shared boolError As Boolean = False
    ''' <summary>Quelldatei nach dem Ver-/Entschlüsseln löschen.</summary>
    Public Shared boolDelete As Boolean = True

    Private TripleDes As New TripleDESCryptoServiceProvider

    Public Sub New(Optional ByVal strKey As String = "<CRYPT_KEY>")
        TripleDes.Key = TruncateHash(strKey, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
    End Sub

    Private Shared Function TruncateHash(ByVal strKey As String, ByVal intLength As Integer) As Byte()
        Dim bytHash() As Byte = New SHA256Managed().ComputeHash(Encoding.Unicode.GetBytes(strKey))
        ReDim Preserve bytHash(intLength - 1)
        Return bytHash
    End Function

    Public Function EncryptData(ByVal strText As String) As String
        Dim bytText() As Byte = Encoding.Unicode.GetBytes(strText)
        Using ms As New MemoryStream
            Using encStream As New CryptoStream(ms, TripleDes.CreateEncryptor(), CryptoStreamMode.Write)
                encStream.Write(bytText, 0, bytText.Length)
                encStream.FlushFinalBlock()
                Return Convert.ToBase64String(ms.ToArray)
            End Using
        End Using
    End Function

    Public Function DecryptData(ByVal strEncrypted As String) As String
        Dim bytEncrypted() As Byte = Convert.FromBase64String(strEncrypted)
        Using ms As New MemoryStream
            Using decStream As New CryptoStream(ms, TripleDes.CreateDecryptor(), CryptoStreamMode.Write)
                decStream.Write(bytEncrypted, 0, bytEncrypted.Length)
                decStream.FlushFinalBlock()
                Return Encoding.Unicode.GetString(ms.ToArray)
            End Using
        End Using
    End Function

    ''' <summary>Verschlüsselt strFile nach strFile.cyneren (IV vorne in der Datei).</summary>
    Public Shared Sub AES_Encrypt(ByVal strFile As String)
        CryptFile(strFile, True)
    End Sub

    ''' <summary>Entschlüsselt strFile in dieselbe Datei ohne ihre letzte Endung (a.txt.cyneren -> a.txt, x.bak.dinob -> x.bak).</summary>
    Public Shared Sub AES_Decrypt(ByVal strFile As String)
        CryptFile(strFile, False)
    End Sub

    Private Shared Sub CryptFile(ByVal strSource As String, ByVal boolEncrypt As Boolean)
        Dim strTarget As String = Nothing
        Try
            If boolEncrypt Then
                strTarget = strSource & strExtension
            Else
                strTarget = strSource.Substring(0, strSource.LastIndexOf("."))
            End If
            Using aes As New AesManaged
                aes.Key = New SHA256Managed().ComputeHash(Encoding.UTF8.GetBytes(strAESKey))
                Using fsIn As New FileStream(strSource, FileMode.Open, FileAccess.Read)
                    Dim fsOut As New FileStream(strTarget, FileMode.Create, FileAccess.Write)
                    Try
                        Dim transform As ICryptoTransform
                        If boolEncrypt Then
                            fsOut.Write(aes.IV, 0, aes.IV.Length)
                            transform = aes.CreateEncryptor()
                        Else
                            Dim bytIV(aes.IV.Length - 1) As Byte
                            If fsIn.Read(bytIV, 0, bytIV.Length) <> bytIV.Length Then Throw New CryptographicException("Datei zu kurz")
                            transform = aes.CreateDecryptor(aes.Key, bytIV)
                        End If
                        Using cs As New CryptoStream(fsOut, transform, CryptoStreamMode.Write)
                            fsIn.CopyTo(cs)
                        End Using
                    Catch
                        fsOut.Dispose()
                        File.Delete(strTarget)
                        Throw
                    End Try
                End Using
            End Using
            If boolDelete Then File.Delete(strSource)
        Catch ex As Exception
            boolError = True
        End Try
    End Sub
End Class
