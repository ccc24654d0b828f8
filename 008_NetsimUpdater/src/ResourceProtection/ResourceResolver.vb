' Answers the application domain's resource lookups from a second assembly that is embedded,
' encrypted, inside this one. Register must run before any resource request this code should
' satisfy. On the first lookup, ResolveResource loads the inner assembly into shared fields, after
' Decipher turns the embedded stream into its bytes. Each lookup after that is matched against the
' inner assembly's resource names.
Imports NetsimUpdater
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Namespace Global.ResourceProtection
Public Class ResourceResolver

    Private Shared resourceAssembly As System.Reflection.Assembly
    ''' <summary>
    ''' Starts empty, so any lookup before a successful load matches nothing and falls through to
    ''' Nothing.
    ''' </summary>
    Private Shared resourceNames() As String = {}

    <System.Reflection.Obfuscation()>
    Public Shared Sub Register()
        AddHandler AppDomain.CurrentDomain.ResourceResolve, AddressOf ResolveResource
    End Sub

    Public Shared Function ResolveResource(sender As Object, args As ResolveEventArgs) As Reflection.Assembly
        If resourceAssembly Is Nothing Then
            SyncLock resourceNames
                Using stream As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("{FEA94A50-E5C8-4edd-BE62-F738BC8C043E}")
                    Dim buffer As Byte() = Decipher(stream)
                    resourceAssembly = System.Reflection.Assembly.Load(buffer)
                    If resourceAssembly IsNot Nothing Then
                        resourceNames = resourceAssembly.GetManifestResourceNames()
                    End If
                End Using
            End SyncLock
        End If
        Dim name As String = args.Name
        For i As Integer = 0 To resourceNames.Length - 1
            If resourceNames(i) = name Then
                Return resourceAssembly
            End If
        Next
        ' Returning Nothing lets the runtime try other resolvers or report the resource as
        ' missing.
        Return Nothing
    End Function

    Private Shared Function Decipher(ByVal stream As Stream) As Byte()
        Dim br As New BinaryReader(stream)
        ' The stream opens with a length-prefixed string whose ASCII bytes become both key and IV.
        ' Everything after it is ciphertext.
        Dim keyString As String = br.ReadString()
        Dim cipherBytes As Byte() = br.ReadBytes(CInt(stream.Length - stream.Position))
        Dim csp As New DESCryptoServiceProvider()
        csp.Key = Encoding.ASCII.GetBytes(keyString)
        csp.IV = Encoding.ASCII.GetBytes(keyString)

        Dim t As ICryptoTransform = csp.CreateDecryptor()
        Dim memStream As New MemoryStream(cipherBytes)
        Dim cryptoStream As New CryptoStream(memStream, t, CryptoStreamMode.Read)
        br = New BinaryReader(cryptoStream)
        ' Plaintext is never longer than the padded ciphertext, so asking for the ciphertext's
        ' length reads to the end, and ReadBytes returns only the bytes actually decrypted.
        Dim returnBytes As Byte() = br.ReadBytes(CInt(memStream.Length))
        Return returnBytes
    End Function

End Class
End Namespace
