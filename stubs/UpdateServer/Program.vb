' Stand-in for the update server and the lab content service, which cannot be had here. It
' listens on 127.0.0.1 (port 8732 unless a second argument names another) and serves, from the
' content folder named by the first argument:
'   GET  /UpdateManifest.xml      the manifest of <content>/bin and <content>/appdata, built with
'                                 the product's own nsFileManifest, each file's URL pointing back
'                                 here
'   GET  /bin/..., /appdata/...   the files themselves
'   POST /ApplicationUpdates.asmx RequireNewInstaller (true below the version in
'                                 <content>/installer-version.txt, default 1) and
'                                 CreateLocalizedManifest (kept in <content>/localized/<key>.xml)
'   POST /LabAccess.svc           GetDBDescription2 and GetDBRecordsBytes of the lab database
'                                 <content>/labs.sdf (see LabAccess.vb)
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml.Linq
Imports NetsimUpdaterShared

Public Module Program

    Private _root As String
    Private _port As Integer = 8732

    Sub Main(args As String())
        Start(args(0), If(args.Length > 1, CInt(args(1)), 8732))
        Console.WriteLine("update server on http://127.0.0.1:" & _port & "/ serving " & _root)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts serving the content folder on 127.0.0.1:port on a background thread.
    ''' </summary>
    Public Function Start(root As String, port As Integer) As HttpListener
        _root = Path.GetFullPath(root)
        _port = port
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & _port & "/")
        listener.Start()
        Dim worker As New Threading.Thread(
            Sub()
                While listener.IsListening
                    Dim ctx As HttpListenerContext
                    Try
                        ctx = listener.GetContext()
                    Catch ex As HttpListenerException
                        Exit While
                    End Try
                    Try
                        Serve(ctx)
                    Catch ex As Exception
                        Console.Error.WriteLine(ex.ToString())
                        ctx.Response.StatusCode = 500
                    End Try
                    ctx.Response.Close()
                End While
            End Sub) With {.IsBackground = True}
        worker.Start()
        Return listener
    End Function

    Private Sub Serve(ctx As HttpListenerContext)
        Dim urlPath = Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath).TrimStart("/"c)
        If ctx.Request.HttpMethod = "POST" Then
            Dim request As XDocument
            Using reader As New StreamReader(ctx.Request.InputStream)
                request = XDocument.Parse(reader.ReadToEnd())
            End Using
            Dim operation = request.Root.Elements().Last().Elements().First()
            Dim result As XElement
            If urlPath.Equals("LabAccess.svc", StringComparison.OrdinalIgnoreCase) Then
                result = LabAccess.Invoke(operation, Path.Combine(_root, "labs.sdf"))
            Else
                result = ApplicationUpdates(operation)
            End If
            Dim envelope As New XElement(Soap + "Envelope", New XElement(Soap + "Body", result))
            Write(ctx, "text/xml; charset=utf-8", Encoding.UTF8.GetBytes(envelope.ToString(SaveOptions.DisableFormatting)))
        ElseIf urlPath.Equals("UpdateManifest.xml", StringComparison.OrdinalIgnoreCase) Then
            Write(ctx, "text/xml", Encoding.UTF8.GetBytes(BuildManifest()))
        Else
            Dim file = Path.GetFullPath(Path.Combine(_root, urlPath))
            If file.StartsWith(_root) AndAlso System.IO.File.Exists(file) Then
                Write(ctx, "application/octet-stream", System.IO.File.ReadAllBytes(file))
            Else
                ctx.Response.StatusCode = 404
            End If
        End If
    End Sub

    Friend ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"

    Private Function BuildManifest() As String
        Dim bin = Path.Combine(_root, "bin"), appData = Path.Combine(_root, "appdata")
        Directory.CreateDirectory(bin)
        Directory.CreateDirectory(appData)
        Dim manifest As New nsFileManifest With {
            .URLBase = "http://127.0.0.1:" & _port & "/",
            .PathToBinFolder = bin, .PathToCommonAppDataFolder = appData,
            .BinEnvironmentVariable = "@BIN", .CommonAppDataEnvironmentVariable = "@WINDCOM"}
        Return manifest.CreateSerializedManifest(New String() {bin, appData}, New List(Of nsFileInfo))
    End Function

    Private Function ApplicationUpdates(operation As XElement) As XElement
        Dim ns = operation.Name.Namespace
        Select Case operation.Name.LocalName
            Case "RequireNewInstaller"
                Dim required As Long = 1
                Dim versionFile = Path.Combine(_root, "installer-version.txt")
                If System.IO.File.Exists(versionFile) Then required = CLng(System.IO.File.ReadAllText(versionFile).Trim())
                Dim client = CLng(operation.Element(ns + "clientInstallerVersion").Value)
                Return Answer(operation, (client < required).ToString().ToLowerInvariant())
            Case "CreateLocalizedManifest"
                Dim key = operation.Element(ns + "authParameter").Value
                Directory.CreateDirectory(Path.Combine(_root, "localized"))
                System.IO.File.WriteAllText(Path.Combine(_root, "localized", key & ".xml"), operation.Element(ns + "filesToUpdate").Value)
                Return Answer(operation, "true")
        End Select
        Throw New NotSupportedException(operation.Name.LocalName)
    End Function

    ''' <summary>
    ''' The wrapped response of a document/literal operation: OpResponse/OpResult.
    ''' </summary>
    Friend Function Answer(operation As XElement, value As Object) As XElement
        Dim ns = operation.Name.Namespace
        Dim name = operation.Name.LocalName
        Return New XElement(ns + (name & "Response"), New XElement(ns + (name & "Result"), value))
    End Function

    Private Sub Write(ctx As HttpListenerContext, contentType As String, bytes As Byte())
        ctx.Response.ContentType = contentType
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

End Module
