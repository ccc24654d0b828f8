' Runs application, command-set and lab updates in sequence inside a designer-built control and
' reports them through a status text box, a label and a progress bar. DownloadApplicationUpdates
' retrieves the application files first, and progress for those arrives through the WithEvents
' handlers of the application updater. Only when that updater reports no restart does the method
' go on to an authorized command-set download and then the lab updates. Lab downloads run on a
' BackgroundWorker: DoWork calls the lab updater, its status events are relayed through
' ReportProgress, and the completion handler ends the run. Both ways of finishing reset the
' cursor, show a completion box and raise ChangeExitButtonState(True) so the host can enable its
' exit button.
Imports NetsimUpdater

Public Class DownloadUpdates
    Public Event ChangeExitButtonState(ByVal enabled As Boolean)
    Public Event DownloadLabUpdatesCompleted(ByVal message As String)
    Private WithEvents _nsAppUpdater As nsApplicationUpdater
    Private WithEvents _nsLabUpdater As nsLabUpdater
    Private _nsCommandUpdater As nsCommandSetUpdater
    Private _currentFileDownloadProgress As Int32
    Private _currentFileDownloadName As String
    Private _currentFileDownloadSize As Int64

    Private WithEvents worker As New System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' With this constructor the three updaters stay Nothing, so they must be assigned through the
    ''' properties before DownloadApplicationUpdates runs, or its first updater access throws a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByRef ApplicationUpdater As nsApplicationUpdater, ByRef LabUpdater As nsLabUpdater, ByRef CommandUpdater As nsCommandSetUpdater)

        _nsAppUpdater = ApplicationUpdater
        _nsCommandUpdater = CommandUpdater
        _nsLabUpdater = LabUpdater

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property ApplicationUpdater() As nsApplicationUpdater
        Get
            Return _nsAppUpdater
        End Get
        Set(ByVal value As nsApplicationUpdater)
            ' Assigning a WithEvents field unhooks the handlers from the previous updater and
            ' hooks the Handles methods below to the new one.
            _nsAppUpdater = value
        End Set
    End Property

    Public Property LabUpdater() As nsLabUpdater
        Get
            Return _nsLabUpdater
        End Get
        Set(ByVal value As nsLabUpdater)
            _nsLabUpdater = value
        End Set
    End Property

    Public Property CommandUpdater() As nsCommandSetUpdater
        Get
            Return _nsCommandUpdater
        End Get
        Set(ByVal value As nsCommandSetUpdater)
            _nsCommandUpdater = value
        End Set
    End Property

    ''' <summary>
    ''' If ProcessUpdatesAndRestart is True after retrieval, nothing else happens here: no
    ''' command-set or lab update runs, the cursor is not reset and ChangeExitButtonState is not
    ''' raised.
    ''' </summary>
    Public Sub DownloadApplicationUpdates()

        lblDownloadStatus.Text = "Processing Updates"
        _nsAppUpdater.RetrieveUpdates(_nsAppUpdater.FilesToUpdate)

        If _nsAppUpdater.ProcessUpdatesAndRestart = False Then

            If _nsCommandUpdater.NewCommandSetAvailable Then
                txtDownloadStatus.Text = txtDownloadStatus.Text & "Attempting to authenticate and download new command set..." & Environment.NewLine
                ' Any return code other than SUCCESS skips the download and logs
                ' the authorization message.
                If _nsCommandUpdater.IsAuthorizedForContent = nsCommandSetUpdater.IsAuthorizedReturnCodesEnum.SUCCESS Then
                    ' The updater's own stored credentials, SKU and path are passed back into it,
                    ' and a True result means the command set was replaced.
                    If _nsCommandUpdater.DownloadCommandSet(_nsCommandUpdater.ActivationCredentials.Username, _nsCommandUpdater.ActivationCredentials.Password, _nsCommandUpdater.ProductSku, _nsCommandUpdater.PathToCommandSet) Then
                        txtDownloadStatus.Text = txtDownloadStatus.Text & "Command set successfully updated." & Environment.NewLine
                    Else
                        txtDownloadStatus.Text = txtDownloadStatus.Text & "An error occurred while updating the command set.  More information is available in the Updates.log file." & Environment.NewLine
                    End If
                Else
                    txtDownloadStatus.Text = txtDownloadStatus.Text & "Authorization check failed for command set update.  Please make sure the product is activated and your credentials are valid." & Environment.NewLine
                End If
                ' Adds a blank line that separates the command-set messages from the lab messages
                ' that follow.
                txtDownloadStatus.Text = txtDownloadStatus.Text & Environment.NewLine
            End If

            ' A non-null UpdateList starts the asynchronous path, whose worker_RunWorkerCompleted
            ' handler does the same cursor reset, message box and event raise that the Else branch
            ' does here.
            If Not _nsLabUpdater.UpdateList Is Nothing Then
                lblDownloadStatus.Text = "Processing Lab Updates"
                DownloadLabUpdates_Async()
            Else
                'reset the cursor
                Me.Cursor = Cursors.Default

                If _nsAppUpdater.ProcessUpdatesAndRestart = False Then

                    'Show the exit button.
                    MessageBox.Show(Me.ParentForm, "Updates complete", "Selnero Updates", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    RaiseEvent ChangeExitButtonState(True)
                End If
            End If
        End If

    End Sub


#Region "Lab Updates"
    Public Sub DownloadLabUpdates_Async()
        ' RunWorkerAsync throws InvalidOperationException on a busy worker, so a second call
        ' during a download is ignored.
        If worker.IsBusy Then Exit Sub
        worker.WorkerSupportsCancellation = True
        ' This must be True before the run starts, because ReportProgress throws
        ' InvalidOperationException when progress reporting is disabled.
        worker.WorkerReportsProgress = True
        worker.RunWorkerAsync()
    End Sub

    Private Sub worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles worker.DoWork
        _nsLabUpdater.DownloadUpdates(_nsLabUpdater.UpdateList)
    End Sub

    ''' <summary>
    ''' BackgroundWorker raises this on the context that started the run, so the controls can be
    ''' updated here.
    ''' </summary>
    Private Sub worker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles worker.ProgressChanged
        Dim status As String = CStr(e.UserState)
        If Not String.IsNullOrWhiteSpace(status) Then

            txtDownloadStatus.Text = txtDownloadStatus.Text & CStr(e.UserState) & Environment.NewLine
        End If
        ' The percentage must fall within the bar's Minimum to Maximum range, or the Value setter
        ' throws.
        prgBarDownloadStatus.Value = e.ProgressPercentage
    End Sub

    Private Sub worker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles worker.RunWorkerCompleted
        Dim status As String
        ' Cancellation is checked before errors. An exception thrown by DownloadUpdates inside
        ' DoWork is caught by the worker and reaches this handler as e.Error, so its message is
        ' logged instead of crashing the UI.
        If e.Cancelled = True Then
            status = "Operation cancelled by user."
        ElseIf e.Error IsNot Nothing Then
            status = e.Error.Message
        Else
            status = "Operation complete."
        End If

        txtDownloadStatus.Text = txtDownloadStatus.Text & status & Environment.NewLine

        'reset the cursor
        Me.Cursor = Cursors.Default

        'process restart should be false already or we would not have made it this far

        If _nsAppUpdater.ProcessUpdatesAndRestart = False Then

            'Show the exit button.
            MessageBox.Show(Me.ParentForm, "Updates complete", "Selnero Updates", MessageBoxButtons.OK, MessageBoxIcon.Information)

            RaiseEvent ChangeExitButtonState(True)
        End If
    End Sub
#End Region

#Region "Application Updates"
    Private Sub _nsAppUpdater_FileDownloadComplete() Handles _nsAppUpdater.FileDownloadComplete
        ' The size shown is whatever FileDownLoadSizeChanges last stored, labelled as KB without
        ' conversion.
        txtDownloadStatus.Text = txtDownloadStatus.Text & "Completed download (" & _currentFileDownloadSize & "KB)." & Environment.NewLine
    End Sub

    Private Sub _nsAppUpdater_FileDownloadError(ex As System.Exception) Handles _nsAppUpdater.FileDownloadError
        txtDownloadStatus.Text = txtDownloadStatus.Text & "Error downloading file: " & ex.Message & Environment.NewLine
    End Sub

    Private Sub _nsAppUpdater_FileDownloadNameChanged(fileName As String) Handles _nsAppUpdater.FileDownloadNameChanged
        ' Resetting to 0 makes the label read "name 0%" when a new file starts. The stored size
        ' keeps its previous value until the size event arrives.
        _currentFileDownloadProgress = 0
        _currentFileDownloadName = fileName
        txtDownloadStatus.Text = txtDownloadStatus.Text & "Downloading " & fileName & "..." & Environment.NewLine
        lblDownloadStatus.Text = _currentFileDownloadName & " " & _currentFileDownloadProgress & "%"
    End Sub

    Private Sub _nsAppUpdater_FileDownloadProgressChanged(percentProgress As Integer) Handles _nsAppUpdater.FileDownloadProgressChanged
        _currentFileDownloadProgress = percentProgress
        lblDownloadStatus.Text = _currentFileDownloadName & " " & _currentFileDownloadProgress & "% of " & _currentFileDownloadSize & "KB"
        prgBarDownloadStatus.Value = percentProgress
    End Sub

    ''' <summary>
    ''' Only stored here; the progress label and the completion message read it later.
    ''' </summary>
    Private Sub _nsAppUpdater_FileDownLoadSizeChanges(fileDownloadSize As Long) Handles _nsAppUpdater.FileDownLoadSizeChanges
        _currentFileDownloadSize = fileDownloadSize
    End Sub


    Private Sub _nsAppUpdater_FileIntegrityCheckFailed(message As String) Handles _nsAppUpdater.FileIntegrityCheckFailed
        txtDownloadStatus.Text = txtDownloadStatus.Text & message & Environment.NewLine
    End Sub


    Private Sub _nsAppUpdater_FilesToUpdateCountChanged(numberOfFilesToUpdate As Integer) Handles _nsAppUpdater.FilesToUpdateCountChanged
        If numberOfFilesToUpdate > 0 Then
            ' The number shown is one more than the count received; for example, a count of 3
            ' prints "Preparing to download 4 application updates...". A count of 0 prints
            ' nothing.
            txtDownloadStatus.Text = txtDownloadStatus.Text & "Preparing to download " & numberOfFilesToUpdate + 1 & " application updates..." & Environment.NewLine
        End If
    End Sub

    Private Sub _nsAppUpdater_PromptForNewInstaller() Handles _nsAppUpdater.PromptForNewInstaller
        MessageBox.Show("A new installer is required and available at HTTP://www.selnero.com/downloads")
    End Sub
#End Region

    Private Sub _nsLabUpdater_LabUpdateStatusChanged(progress As Integer, status As String) Handles _nsLabUpdater.LabUpdateStatusChanged
        ' The lab updater's status is routed through the worker so that the text box and progress
        ' bar change only in worker_ProgressChanged. The progress value goes straight into the
        ' progress bar, so it is expected as a percentage.
        worker.ReportProgress(progress, status)
    End Sub

End Class
