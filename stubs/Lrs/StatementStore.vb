' Stands in for the xAPI statement store (LRS): POST and GET on <prefix>statements, as an xAPI
' 1.0.3 store answers them, with the statements kept in a JSON file.
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq

Public Class StatementStore
    Private ReadOnly _Listener As New HttpListener
    Private ReadOnly _File As String
    Private ReadOnly _Auth As String
    Private ReadOnly _Statements As JArray

    ''' <summary>With user Nothing any credentials are taken; otherwise only Basic user:password.</summary>
    Public Sub New(prefix As String, file As String, user As String, password As String)
        _Listener.Prefixes.Add(prefix)
        _File = file
        If user IsNot Nothing Then _Auth = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(user & ":" & password))
        _Statements = If(IO.File.Exists(file), JArray.Parse(IO.File.ReadAllText(file)), New JArray)
    End Sub

    Public Sub Start()
        _Listener.Start()
        Dim worker As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        worker.Start()
    End Sub

    Public Sub [Stop]()
        _Listener.Close()
    End Sub

    Private Sub Listen()
        While _Listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = _Listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Dim answer As (Status As Integer, Text As String)
            Try
                answer = Handle(context.Request)
            Catch ex As Exception
                answer = (400, ex.Message)
            End Try
            With context.Response
                .AddHeader("X-Experience-API-Version", "1.0.3")
                .StatusCode = answer.Status
                .ContentType = If(answer.Status = 200, "application/json", "text/plain")
                Dim bytes = Encoding.UTF8.GetBytes(If(answer.Text, ""))
                .OutputStream.Write(bytes, 0, bytes.Length)
                .Close()
            End With
        End While
    End Sub

    Private Function Handle(request As HttpListenerRequest) As (Integer, String)
        If Not request.Url.AbsolutePath.TrimEnd("/"c).EndsWith("/statements") Then Return (404, Nothing)
        If request.Headers("X-Experience-API-Version") Is Nothing Then Return (400, "X-Experience-API-Version header missing")
        If _Auth IsNot Nothing AndAlso request.Headers("Authorization") <> _Auth Then Return (401, Nothing)

        SyncLock _Statements
            Select Case request.HttpMethod
                Case "POST"
                    Dim body = JToken.Parse(New IO.StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd())
                    Dim received = If(body.Type = JTokenType.Array, body.Children(Of JObject)().ToList(), New List(Of JObject) From {CType(body, JObject)})
                    Dim ids As New JArray
                    For Each statement In received
                        For Each required In {"actor", "verb", "object"}
                            If statement(required) Is Nothing Then Return (400, $"statement lacks '{required}'")
                        Next
                        If statement("id") Is Nothing Then statement("id") = Guid.NewGuid().ToString()
                        If Find(statement("id").ToString()) IsNot Nothing Then Return (409, $"statement {statement("id")} exists")
                        statement("stored") = DateTime.UtcNow.ToString("o")
                        ids.Add(statement("id"))
                    Next
                    For Each statement In received
                        _Statements.Add(statement)
                    Next
                    IO.File.WriteAllText(_File, _Statements.ToString())
                    Return (200, ids.ToString())
                Case "GET"
                    Dim id = request.QueryString("statementId")
                    If id Is Nothing Then Return (200, New JObject From {{"statements", _Statements}, {"more", ""}}.ToString())
                    Dim statement = Find(id)
                    Return If(statement Is Nothing, (404, Nothing), (200, statement.ToString()))
                Case Else
                    Return (405, Nothing)
            End Select
        End SyncLock
    End Function

    Private Function Find(id As String) As JToken
        Return _Statements.FirstOrDefault(Function(s) String.Equals(CStr(s("id")), id, StringComparison.OrdinalIgnoreCase))
    End Function

End Class
