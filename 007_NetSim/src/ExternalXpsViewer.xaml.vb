' Displays an XPS document in a window, loaded either from an in-memory byte array or from a file
' on disk, and opens it at a requested page. For bytes, the package is registered in the
' process-wide PackageStore under a made-up memorystream URI, so the XpsDocument can resolve its
' parts through that URI. The Closing handler removes that registration and closes the document.
' If opening fails, the error goes to Application.HandleException, and the window is still shown.
' A navigation handler opens only absolute http, https or mailto links through the shell.
Imports System.IO
Imports System.IO.Packaging
Imports System.Windows.Xps.Packaging
Imports System.Windows.Navigation
Imports System.ComponentModel

Partial Public Class ExternalXpsViewer

    Private mXpsDocument As XpsDocument
    Private mXpsUri As Uri

    Public Shadows Sub Show(ByVal pDocumentTitle As String, _
                            ByVal pBytes As Byte(), _
                            Optional ByVal pStartPage As Integer = 0)
        Me.InitializeComponent()
        Me.Title = pDocumentTitle

        Try
            Dim vMemoryStream As New MemoryStream(pBytes)
            Dim vPackage = Package.Open(vMemoryStream)
            ' A fresh GUID per viewer keeps URIs unique in PackageStore, where adding an already
            ' registered URI throws, so several viewers can be open at once.
            mXpsUri = New Uri("memorystream://" + Guid.NewGuid().ToString + ".xps")
            PackageStore.AddPackage(mXpsUri, vPackage)

            ' The URI passed here must match the one just registered, or the document cannot
            ' locate its package.
            mXpsDocument = New XpsDocument(vPackage, CompressionOption.Maximum, mXpsUri.AbsoluteUri)

            Me.DocumentViewer1.Document = mXpsDocument.GetFixedDocumentSequence
            ' pStartPage defaults to 0, the first page.
            Me.DocumentViewer1.GoToPage(pStartPage)

        Catch vEx As UnauthorizedAccessException
            Application.HandleException(Me, vEx)
        Catch vEx As Exception
            Application.HandleException(Me, vEx)
        End Try

        ' The window is shown whether or not loading succeeded, so a failed load leaves an empty
        ' viewer.
        MyBase.Show()

    End Sub

    Public Shadows Sub Show(ByVal pDocumentTitle As String, _
                            ByVal pFilePath As String, _
                            Optional ByVal pStartPage As Integer = 0)
        Me.InitializeComponent()
        Me.Title = pDocumentTitle

        Try
            mXpsDocument = New XpsDocument(pFilePath, FileAccess.Read)

            Me.DocumentViewer1.Document = mXpsDocument.GetFixedDocumentSequence
            Me.DocumentViewer1.GoToPage(pStartPage)

        Catch vEx As UnauthorizedAccessException
            Application.HandleException(Me, vEx)
        Catch vEx As Exception
            Application.HandleException(Me, vEx)
        End Try

        MyBase.Show()

    End Sub

    ''' <summary>
    ''' mXpsUri is set only by the byte-array overload, so for file-based documents only the
    ''' document close runs.
    ''' </summary>
    Private Sub ExternalXpsViewer_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If mXpsUri IsNot Nothing Then
            PackageStore.RemovePackage(mXpsUri)
        End If
        If mXpsDocument IsNot Nothing Then
            mXpsDocument.Close()
        End If
    End Sub

    Private Sub DocumentViewer1_RequestNavigate(ByVal sender As Object, ByVal e As RequestNavigateEventArgs)
        Try
            ' Relative or missing URIs are ignored, and so is any scheme other than the three
            ' checked below.
            If e.Uri Is Nothing OrElse Not e.Uri.IsAbsoluteUri Then
                Return
            End If
            Dim vScheme As String = e.Uri.Scheme
            If String.Equals(vScheme, Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) OrElse _
               String.Equals(vScheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase) OrElse _
               String.Equals(vScheme, Uri.UriSchemeMailto, StringComparison.OrdinalIgnoreCase) Then
                Process.Start(e.Uri.AbsoluteUri)
            End If
        Catch
        End Try
    End Sub

End Class
