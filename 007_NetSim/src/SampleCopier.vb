Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ComponentModel
Imports CytaFen

Public Class SampleCopier
    Implements IThreadedOperation


    Private WithEvents mWorker As BackgroundWorker

    ''' <summary>
    ''' Copies only the top-level files of the source folder; subfolders are not copied. Every file
    ''' goes inside one Try, so the first failure stops the remaining copies and is logged rather
    ''' than thrown.
    ''' </summary>
    Private Sub CopySampleLab(ByVal sourceDirectory As String, ByVal destDirectory As String)
        Try
            'If the folder the sample lab was to be copied to does not exist, create it
            If (Not Directory.Exists(destDirectory)) Then
                Directory.CreateDirectory(destDirectory)
            End If

            'If the folder that the sample lab was to be copied to and the folder to BE copied exist, continue
            If Directory.Exists(destDirectory) AndAlso Directory.Exists(sourceDirectory) Then

                'Loop through each file in the SampleFiles directory
                For Each fi As String In Directory.GetFiles(sourceDirectory)
                    'Make sure that the file to be copied is not the same as the file in the directory
                    If (Not CompareFiles(fi, Path.Combine(destDirectory, Path.GetFileName(fi)))) Then
                        File.Copy(fi, Path.Combine(destDirectory, Path.GetFileName(fi)), True)
                    End If
                Next
            End If
        Catch ex As Exception
            Application.Logger.Error("There was an error copying the sample lab files to the local user folder", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when both files exist and GetBuffer returns equal contents for them. A
    ''' missing file, a failure to create Activation, or a read error all return False, which makes
    ''' the caller copy.
    ''' </summary>
    Private Function CompareFiles(ByVal pathToFirstFile As String, ByVal pathToSecondFile As String) As Boolean
        Dim interop As CytaFen.Activation
        Try
            interop = New CytaFen.Activation()
        Catch ex As Exception
            Application.Logger.Error("There was an error instantiating the object", ex)
            Return (False)
        End Try

        If (File.Exists(pathToFirstFile) AndAlso File.Exists(pathToSecondFile)) Then
            'Create a FileInfo object for the provided paths
            Try
                Dim firstFileInfo As New System.IO.FileInfo(pathToFirstFile)
                Dim secondFileInfo As New System.IO.FileInfo(pathToSecondFile)

                ' Create two buffers.
                Dim firstBuffer As Byte() = interop.GetBuffer(firstFileInfo)
                Dim secondBuffer As Byte() = interop.GetBuffer(secondFileInfo)

                ' True only when both buffers have the same length and the same bytes in the same
                ' order.
                Return Linq.Enumerable.SequenceEqual(firstBuffer, secondBuffer)

            Catch ex As Exception
                Application.Logger.Error("There was an error comparing the files", ex)
                Return (False)
            End Try

        Else
            Return (False)
        End If

    End Function

#Region "Events"
    Public Event Complete() Implements IThreadedOperation.Complete
#End Region

#Region "Methods"
    Public Sub Cancel() Implements IThreadedOperation.Cancel
        If mWorker IsNot Nothing Then mWorker.CancelAsync()
    End Sub

    Public Sub Start() Implements IThreadedOperation.Start
        mWorker = New BackgroundWorker()
        mWorker.WorkerSupportsCancellation = True
        mWorker.RunWorkerAsync()
    End Sub
#End Region

    Private Sub mWorker_DoWork(ByVal sender As Object _
        , ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mWorker.DoWork
        ' The samples live in the shared application data folder and are copied into the user's
        ' documents, under the same subfolder name in both.
        Dim pDestinationDirectory As String = Path.Combine(Common.MyUserNetSimDocumentsDirectory(), "Sample Compiler Lab")
        Dim pSourceDirection As String = Path.Combine(Common.MyCommonApplicationDataDirectory(), "Sample Compiler Lab")

        CopySampleLab(pSourceDirection, pDestinationDirectory)
    End Sub

    Private Sub mWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        RaiseEvent Complete()
    End Sub
End Class
