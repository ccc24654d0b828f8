' Serves manifest resources from a second assembly stored encrypted inside this one. rrr hooks the
' app domain's resource resolve event. On the first request, LoadAssembly decrypts the embedded
' stream with ReadStream, loads it and caches the assembly and its resource names in shared
' fields. Later requests only match names against that cache.
Imports NetSim.Activation.UI
Namespace Global.ResourceProtection
    Public Class ResourceResolver
        Private Shared assembly As System.Reflection.Assembly

        <Global.System.Reflection.Obfuscation()> _
        Public Shared Sub rrr()
            ' The handler runs only after this has been called, so the call must come before any
            ' lookup that needs these resources.
            AddHandler AppDomain.CurrentDomain.ResourceResolve, AddressOf LoadAssembly
        End Sub

        Public Shared Function LoadAssembly(sender As Object, args As ResolveEventArgs) As System.Reflection.Assembly
            If assembly Is Nothing Then
                SyncLock Names
                    Dim strm As System.IO.Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("{FEA94A50-E5C8-4edd-BE62-F738BC8C043E}")
                    Try
                        Dim data As Byte() = ReadStream(strm)
                        assembly = System.Reflection.Assembly.Load(data)
                        If (Not assembly Is Nothing) Then Names = assembly.GetManifestResourceNames()
                    Finally
                        If strm IsNot Nothing Then strm.Dispose()
                    End Try
                End SyncLock
            End If

            ' Scans the cached names from last to first, and returns the assembly only on an exact
            ' match with the requested name. Otherwise it returns Nothing.
            Dim Counter As Int32 = Names.Length, FullName As String = args.Name
            While Counter > 0
                Counter = Counter - 1
                If Names(Counter) <> FullName Then Continue While
                Return assembly
            End While
            Return Nothing
        End Function

        Private Shared Function ReadStream(ByVal resource As System.IO.Stream) As Byte()
            Dim reader As New System.IO.BinaryReader(resource)
            ' The stream begins with a length-prefixed string that serves as both the DES key and
            ' the IV, so it must give eight ASCII bytes. Everything after it is ciphertext.
            Dim key As String = reader.ReadString()
            Dim data As Byte() = reader.ReadBytes(CInt(resource.Length - resource.Position))
            Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
            des.Key = System.Text.Encoding.ASCII.GetBytes(key)
            des.IV = System.Text.Encoding.ASCII.GetBytes(key)
            Dim dest As System.Security.Cryptography.ICryptoTransform = des.CreateDecryptor()
            Dim Write As New System.IO.MemoryStream(data)
            Dim Read As New System.Security.Cryptography.CryptoStream(Write, dest, System.Security.Cryptography.CryptoStreamMode.Read)
            reader = New System.IO.BinaryReader(Read)
            Dim result As Byte() = reader.ReadBytes(CInt(Write.Length))
            Return result
        End Function

        Private Shared Names As String() = New String(-1) {}
    End Class
End Namespace
