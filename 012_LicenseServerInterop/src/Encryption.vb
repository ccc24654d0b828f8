Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Encryption of the licence activity file (AES with the caller's key and a zero IV) and the
''' simple reversible scrambling of the corporate code in its log file.
''' </summary>
Public Class Encryption
    Private ReadOnly byteIV() As Byte = New Byte(15) {}

    Public Function getDecryptedBytes(ByVal pathToFile As String, ByVal key() As Byte) As Byte()
        Return decryptBytes(File.ReadAllBytes(pathToFile), key)
    End Function

    ''' <summary>
    ''' The encrypted bytes of the file; with an output path they are also written there.
    ''' </summary>
    Public Function encryptFile(ByVal pathToFile As String, ByVal pathToOutputFile As String, ByVal key() As Byte) As Byte()
        Dim encrypted() As Byte = Transform(File.ReadAllBytes(pathToFile), key, True)
        If pathToOutputFile <> "" Then File.WriteAllBytes(pathToOutputFile, encrypted)
        Return encrypted
    End Function

    Public Function decryptBytes(ByVal encryptedBytes() As Byte, ByVal key() As Byte) As Byte()
        Return Transform(encryptedBytes, key, False)
    End Function

    ''' <summary>Its own inverse: each character's low bits are flipped.</summary>
    Public Function SimpleCrypt(ByVal text As String) As String
        Dim chars() As Char = text.ToCharArray()
        For i As Integer = 0 To chars.Length - 1
            chars(i) = ChrW(AscW(chars(i)) Xor 15)
        Next
        Return New String(chars)
    End Function

    Private Function Transform(ByVal data() As Byte, ByVal key() As Byte, ByVal encrypt As Boolean) As Byte()
        Using aes As New RijndaelManaged
            Dim t As ICryptoTransform = If(encrypt, aes.CreateEncryptor(key, byteIV), aes.CreateDecryptor(key, byteIV))
            Return t.TransformFinalBlock(data, 0, data.Length)
        End Using
    End Function
End Class
