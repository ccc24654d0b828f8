Imports System.Configuration
Imports System.Net.Http
Imports System.Text
Imports Newtonsoft.Json.Linq

Namespace Global.Selnero.Shared.Caching

    ''' <summary>
    ''' Sends cached xAPI statements, already written as JSON, to the statement store (LRS). The
    ''' store's address is the appSettings value of app.config named by the endpoint name; the
    ''' store is reached with the user's account as Basic credentials.
    ''' </summary>
    Public Class UploadHelper

        Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(UploadHelper))

        Private ReadOnly mEndPoint As String
        Private ReadOnly mAuthorization As String

        Public Sub New(ByVal pUsername As String, ByVal pPassword As String, ByVal pEndPointName As String)
            mEndPoint = ConfigurationManager.AppSettings(pEndPointName)
            mAuthorization = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(pUsername & ":" & pPassword))
        End Sub

        ''' <summary>
        ''' Posts the statements as one JSON array to the store's statements resource and returns how
        ''' many the store kept; 0 when the store refused them or could not be reached.
        ''' </summary>
        Public Function UploadStatements(ByVal pStatements As IEnumerable(Of String)) As Integer
            If String.IsNullOrEmpty(mEndPoint) Then
                Log.Error("No statement store address is configured.")
                Return 0
            End If
            Try
                Using lClient As New HttpClient(), lRequest As New HttpRequestMessage(HttpMethod.Post, mEndPoint.TrimEnd("/"c) & "/statements")
                    lRequest.Headers.Add("X-Experience-API-Version", "1.0.3")
                    lRequest.Headers.TryAddWithoutValidation("Authorization", mAuthorization)
                    lRequest.Content = New StringContent("[" & String.Join(",", pStatements) & "]", Encoding.UTF8, "application/json")
                    Using lReply As HttpResponseMessage = lClient.SendAsync(lRequest).Result
                        If Not lReply.IsSuccessStatusCode Then
                            Log.Warn(String.Format("The statement store answered {0}.", CInt(lReply.StatusCode)))
                            Return 0
                        End If
                        ' The store answers with the ids of the statements it kept.
                        Return JArray.Parse(lReply.Content.ReadAsStringAsync().Result).Count
                    End Using
                End Using
            Catch ex As Exception
                Log.Error("Could not upload the statements.", ex)
                Return 0
            End Try
        End Function

    End Class

End Namespace
