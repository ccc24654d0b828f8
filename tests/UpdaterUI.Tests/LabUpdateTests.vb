''' <summary>
''' The updater's lab step: the proxy it goes through and what the download panel reports.
''' </summary>
Public Class LabUpdateTests

    Public Sub New()
        UseTestConfiguration()
    End Sub

    <Fact>
    Public Sub LabUpdates_GoThroughTheManualProxyWithItsCredentials()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim requests As New List(Of String)
        ' A proxy that asks for credentials, then turns the request away.
        Dim proxy = Task.Run(
            Sub()
                Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                    Dim reader As New StreamReader(stream, Encoding.ASCII)
                    For Each reply As String In {"407 Proxy Authentication Required" & vbCrLf & "Proxy-Authenticate: Basic realm=""proxy""", "502 Bad Gateway"}
                        Dim head As String = "", line As String = reader.ReadLine()
                        Do Until line = ""
                            head &= line & vbLf
                            line = reader.ReadLine()
                        Loop
                        requests.Add(head)
                        Dim length As Integer = CInt(Regex.Match(head, "Content-Length: (\d+)").Groups(1).Value)
                        reader.ReadBlock(New Char(length - 1) {}, 0, length)
                        Dim answer As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & reply & vbCrLf & "Content-Length: 0" & vbCrLf & vbCrLf)
                        stream.Write(answer, 0, answer.Length)
                    Next
                End Using
            End Sub)

        Dim labs As New nsLabUpdater With {.Proxy = New nsProxy("http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port, "student", "secret", "")}
        labs.CreateUpdateList()
        proxy.Wait(10000)
        listener.Stop()

        Assert.Equal(2, requests.Count)
        Assert.StartsWith("POST http://labs.netsim.invalid/LabAccess.svc ", requests(0))
        Assert.Contains("Proxy-Authorization: Basic " & Convert.ToBase64String(Encoding.ASCII.GetBytes("student:secret")), requests(1))
    End Sub

    <Fact>
    Public Sub LabDownload_ThatCannotReachTheServerEndsInAnErrorStatus()
        Dim labs As New nsLabUpdater("Data Source=" & Path.GetTempFileName())
        Dim progress As New List(Of Integer)
        AddHandler labs.LabUpdateStatusChanged, Sub(percent, status) progress.Add(percent)

        labs.DownloadUpdates(New List(Of List(Of String)))

        Assert.Equal(0, progress.Last())
    End Sub

    <Fact>
    Public Sub DownloadPanel_ReportsTheLabResult()
        Dim panel As New UpdaterUI.DownloadUpdates(New nsApplicationUpdater, New nsLabUpdater, Nothing)
        Dim done As Boolean
        AddHandler panel.ChangeExitButtonState, Sub(enabled) done = enabled
        ' Closes the "Updates complete" message box.
        Dim closer As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).ToList.ForEach(Sub(f) f.Close())

        panel.DownloadLabUpdates_Async()
        Dim until As Date = Now.AddSeconds(20)
        Do Until done OrElse Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        closer.Dispose()

        Assert.EndsWith("Operation complete." & Environment.NewLine, panel.Controls.Find("txtDownloadStatus", True)(0).Text)
    End Sub

    <Fact>
    Public Sub ManualProxy_CorrectedAfterAFailedCheck_IsUsedOnTheRetry()
        Dim updater As New UpdaterUI.frmUpdates
        Dim field = Function(name As String) updater.Controls.Find(name, True)(0)
        CType(field("radManualProxy"), RadioButton).Checked = True
        ' Closes the "Connection Error" message box each failed check shows.
        Dim closer As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot updater).ToList.ForEach(Sub(f) f.Close())
        updater.Show()
        For Each address As String In {"127.0.0.1:1", "127.0.0.1:9"}
            field("txtHttpProxyAddress").Text = address
            CType(field("btnNext"), Button).PerformClick()
        Next
        closer.Dispose()
        updater.Close()

        Assert.Equal("http://127.0.0.1:9", updater.Proxy.ProxyHost)
    End Sub

End Class
