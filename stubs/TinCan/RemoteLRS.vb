' Stands in for the TinCan xAPI library's RemoteLRS and LRSResponses: SaveStatements posts the
' statements as one JSON array to <endpoint>statements with Basic authentication and the
' xAPI version header, as the library does.
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json.Linq

Public Class RemoteLRS
    Private ReadOnly _Endpoint As String
    Private ReadOnly _Auth As String

    Public Sub New(endpoint As String, username As String, password As String)
        _Endpoint = If(endpoint.EndsWith("/"), endpoint, endpoint & "/")
        _Auth = Convert.ToBase64String(Encoding.UTF8.GetBytes(username & ":" & password))
    End Sub

    ''' <summary>Any refusal by the store or transport error gives success False.</summary>
    Public Function SaveStatements(statements As List(Of Statement)) As LRSResponses.StatementsResultLRSResponse
        Dim response As New LRSResponses.StatementsResultLRSResponse
        Dim body As New JArray(statements.Select(Function(s) JObject.Parse(s.ToJSON())))
        Try
            Using client As New HttpClient, request As New HttpRequestMessage(HttpMethod.Post, _Endpoint & "statements")
                request.Headers.Add("X-Experience-API-Version", "1.0.3")
                request.Headers.Add("Authorization", "Basic " & _Auth)
                request.Content = New StringContent(body.ToString(), Encoding.UTF8, "application/json")
                Using reply = client.SendAsync(request).Result
                    response.success = reply.IsSuccessStatusCode
                End Using
            End Using
        Catch ex As Exception
            Trace.TraceError(ex.GetBaseException().Message)
        End Try
        Return response
    End Function
End Class

Namespace LRSResponses
    Public Class StatementsResultLRSResponse
        Public success As Boolean
    End Class
End Namespace
