' Shows lab text in a DocumentViewer, loading an XPS document from a file path or a byte array.
' When SolutionsEnabled and UserSolutionsEnabled are both on, the whole document is shown.
' Otherwise GetTasksOnly finds the first page with a "Lab Solutions" glyph run and builds a new
' document from only the pages before it. Zoom commands move by a fixed step of 5, and clicked
' links are opened outside the application.
Imports System.Windows
Imports Microsoft.Win32.SafeHandles
Imports System.Windows.Xps
Imports System.Windows.Documents
Imports System.Windows.Xps.Packaging
Imports System.IO
Imports System.IO.Packaging
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.Xml
Imports System.Collections.Generic
Imports System.Linq
Public Class LabTextViewer : Inherits DocumentViewer

    Private _xpsDocument As XpsDocument
    Private _Package As Package

    ''' <summary>
    ''' Zoom is in percent, so one command moves from 100 to 95 or to 105.
    ''' </summary>
    Private Const ZOOM_INCREMENT As Integer = 5

#Region "Constructors"

#End Region

#Region "Overridden methods"

    Protected Overrides Sub OnDecreaseZoomCommand()
        Zoom = Zoom - ZOOM_INCREMENT
    End Sub

    Protected Overrides Sub OnIncreaseZoomCommand()
        Zoom = Zoom + ZOOM_INCREMENT
    End Sub

#End Region

#Region "Document Load methods"

    Public Sub DocumentLinkClicked(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        ' Hands the absolute URI to the shell, which opens it with the program registered for its
        ' scheme.
        System.Diagnostics.Process.Start(e.Uri.AbsoluteUri)
    End Sub

    Public Sub LoadXPSDocument(filePath As String, Optional pStartPage As Integer = 0)

        ' The earlier document is closed before the new one opens. Exceptions from opening and
        ' displaying go to Application.HandleException rather than out of this method.
        If _xpsDocument IsNot Nothing Then _xpsDocument.Close()

        Try

            _xpsDocument = New XpsDocument(filePath, FileAccess.Read)

            ' The full document, solutions included, is shown only when both settings are true;
            ' otherwise the solutions pages are cut off.
            If (Common.MyUserSettings().SolutionsEnabled AndAlso Common.MyUserSettings().UserSolutionsEnabled) = True Then
                Me.Document = _xpsDocument.GetFixedDocumentSequence()
            Else
                Me.Document = GetTasksOnly(_xpsDocument)
            End If
            Me.GoToPage(pStartPage)

        Catch ex As UnauthorizedAccessException
            Application.HandleException(Me, ex)
        Catch ex As Exception
            Application.HandleException(Me, ex)
        End Try

    End Sub

    Public Sub LoadXPSDocument(pBytes As Byte(), Optional pStartPage As Integer = 0)

        If _xpsDocument IsNot Nothing Then _xpsDocument.Close()

        Try

            Dim ms As MemoryStream = New MemoryStream(pBytes)
            _Package = Package.Open(ms)
            ' The package is registered in PackageStore under this fixed URI so the XpsDocument
            ' built from it can resolve its parts through that URI.
            Dim uri As Uri = New Uri("memorystream://MyXpsDocument.xps")

            ' The URI never changes, so a later byte load removes the earlier registration first,
            ' as PackageStore won't accept a second package under the same URI.
            If _xpsDocument IsNot Nothing Then PackageStore.RemovePackage(uri)

            PackageStore.AddPackage(uri, _Package)
            _xpsDocument = New XpsDocument(_Package, CompressionOption.NotCompressed, "memorystream://MyXpsDocument.xps")

            If (Common.MyUserSettings().SolutionsEnabled AndAlso Common.MyUserSettings().UserSolutionsEnabled) = True Then
                ' Aliased text rendering is applied only in the full-document branch.
                Me.VisualTextRenderingMode = Media.TextRenderingMode.Aliased
                Me.Document = _xpsDocument.GetFixedDocumentSequence()
            Else
                Me.Document = GetTasksOnly(_xpsDocument)
            End If
            Me.GoToPage(pStartPage)

        Catch ex As UnauthorizedAccessException
            Application.HandleException(Me, ex)
        Catch ex As Exception
            Application.HandleException(Me, ex)
        End Try
    End Sub

    Private Function GetSolutionsStartPage(ByVal pXpsDocument As XpsDocument) As Integer
        ' Reads every page's markup in document order. It returns the PageNumber of the first page
        ' holding a Glyphs element whose UnicodeString is exactly "Lab Solutions", or -1 when no
        ' page has one.
        Dim xpsReader As IXpsFixedDocumentSequenceReader = pXpsDocument.FixedDocumentSequenceReader
        For Each doc In xpsReader.FixedDocuments
            For Each pageReader In doc.FixedPages
                Dim reader As XmlReader = pageReader.XmlReader
                If reader IsNot Nothing Then
                    While reader.Read
                        If reader.Name = "Glyphs" AndAlso reader.HasAttributes AndAlso reader.GetAttribute("UnicodeString") IsNot Nothing Then
                            If reader.GetAttribute("UnicodeString") = "Lab Solutions" Then Return pageReader.PageNumber
                        End If
                    End While
                End If
            Next
        Next
        Return -1
    End Function

    Private Function GetTasksOnly(ByVal pXpsDocument As XpsDocument) As FixedDocumentSequence

        Dim solutionsPageNumber As Integer = GetSolutionsStartPage(pXpsDocument)
        ' Only a positive page number cuts the document; -1 or 0 shows it all. Example: a heading
        ' on page number 5 gives GetRange(0, 4), which keeps the first four pages.
        If solutionsPageNumber > 0 Then
            Dim pages As List(Of PageContent) = GetAllPages(pXpsDocument.GetFixedDocumentSequence)
            Dim tasksPages As List(Of PageContent) = pages.GetRange(0, solutionsPageNumber - 1)
            Return CreateNewDocumentFromPages(tasksPages)
        Else
            Return pXpsDocument.GetFixedDocumentSequence
        End If

    End Function

    Private Function CreateNewDocumentFromPages(pages As IEnumerable(Of PageContent)) As FixedDocumentSequence
        Dim fixedDocumentSeq As FixedDocumentSequence = New FixedDocumentSequence()
        Dim docRef As DocumentReference = New DocumentReference()
        Dim fixedDoc As FixedDocument = New FixedDocument()
        docRef.SetDocument(fixedDoc)

        For Each page As PageContent In pages

            ' New PageContent objects take the same source and base URI, so each page still
            ' resolves against the original package while the original pages stay in their own
            ' document.
            Dim newPage As PageContent = New PageContent()
            newPage.Source = page.Source
            CType(newPage, IUriContext).BaseUri = CType(page, IUriContext).BaseUri

            ' Loads the page root from its source right away, forcing a reload.
            Dim pageRoot As FixedPage = newPage.GetPageRoot(True)

            fixedDoc.Pages.Add(newPage)

        Next

        fixedDocumentSeq.References.Add(docRef)
        Return fixedDocumentSeq
    End Function


    Private Function GetAllPages(ByVal pDocument As FixedDocumentSequence) As List(Of PageContent)
        ' Loads each referenced document, forcing a reload, and appends their pages in reference
        ' order into one flat list.
        Dim docs As IEnumerable(Of FixedDocument) = pDocument.References.Select(Function(r) r.GetDocument(True))
        Dim pages As List(Of PageContent) = New List(Of PageContent)

        For Each doc As FixedDocument In docs
            pages.AddRange(doc.Pages)
        Next

        Return pages
    End Function

#End Region

End Class
