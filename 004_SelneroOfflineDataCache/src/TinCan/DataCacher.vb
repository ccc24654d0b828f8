Imports TinCan

Namespace TinCan

''' <summary>
''' Handles caching of any data that objects implementing the <see cref="ITinCanable" /> interface provide.
''' </summary>
''' <typeparam name="T">The type of objects that this class will handle.</typeparam>
Public Class DataCacher(Of T As ITinCanable)
    Inherits BaseSimpleCacher(Of T)

    Private Shared ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(DataCacher(Of T)))

    Public Property EndPoint As String

    Public Property Username As String

    Public Property Password As String

    ''' <summary>
    ''' Creates a new instance of the <see cref="DataCacher(Of T)" />.
    ''' </summary>
    ''' <param name="path">The path to the cache file.</param>
    Sub New(ByVal path As String)
        MyBase.New(path)
    End Sub

    ''' <summary>
    ''' Empty data returns False, not True, and any exception is logged and also gives False.
    ''' </summary>
    Protected Overrides Function UploadData(ByVal data As IEnumerable(Of T)) As Boolean
        Try
            If data.Count > 0 Then
                Dim statements As New List(Of Statement)

                ' All records convert before any request is made, so one failing record stops the
                ' whole batch.
                For Each element In data
                    statements.Add(element.ToTinCanStatement)
                Next

                ' The address and credentials are read at each upload, so changes apply to the
                ' next batch.
                Dim lrs As RemoteLRS = New RemoteLRS(EndPoint, Username, Password)

                ' The whole batch goes in one call, and its success flag decides the result.
                Dim response As Global.TinCan.LRSResponses.StatementsResultLRSResponse = lrs.SaveStatements(statements)

                Return response.success
            End If
        Catch e As Exception
            Log.Error(e)
        End Try

        Return False
    End Function

End Class

''' <summary>
''' Handles caching of any data that objects implementing the <see cref="ITinCanable" /> interface provide.
''' </summary>
''' <typeparam name="T">The type of objects that this class will handle.</typeparam>
Public Class DataCacherV2(Of T As ITinCanable)
    Inherits BaseSimpleCacher(Of T)

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Nothing by default; if unset, Invoke throws, which is logged and returns False.
    ''' </summary>
    Public Property UploadStatementsFunc As Func(Of IEnumerable(Of String), Integer) = Nothing

    ''' <summary>
    ''' Creates a new instance of the <see cref="DataCacherV2(Of T)" />.
    ''' </summary>
    ''' <param name="path">The path to the cache file.</param>
    Sub New(ByVal path As String)
        MyBase.New(path)
    End Sub

    Protected Overrides Function UploadData(ByVal data As IEnumerable(Of T)) As Boolean
        Try
            If data.Count > 0 Then
                Dim uploadStatements As New List(Of String)
                For Each element In data
                    uploadStatements.Add(element.ToTinCanStatement.ToJSON(True))
                Next
                Dim result = UploadStatementsFunc.Invoke(uploadStatements)
                ' Any positive count means success; zero or negative returns False.
                If result > 0 Then Return True Else Return False
            End If
        Catch e As Exception
            log.Error("Error uploading data!", e)
        End Try

        Return False
    End Function

End Class

End Namespace
