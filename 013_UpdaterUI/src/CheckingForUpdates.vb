Imports log4net
Imports NetsimUpdater

''' <summary>
''' Second step of the wizard: asks the application, command set and lab updaters what is new,
''' on a background worker, and raises CheckForUpdatesComplete when all three have answered.
''' </summary>
Public Class CheckingForUpdates
    Inherits System.Windows.Forms.UserControl

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(CheckingForUpdates))
    Public Event CheckForUpdatesComplete(ByVal message As String)
    Private _nsAppUpdater As nsApplicationUpdater
    Private _nsLabUpdater As nsLabUpdater
    Private _nsCommandUpdater As nsCommandSetUpdater
    Private WithEvents worker As New System.ComponentModel.BackgroundWorker
    Friend WithEvents lblCheckingStatus As New System.Windows.Forms.Label
    Friend WithEvents prgBarChecking As New System.Windows.Forms.ProgressBar

    Public Sub New()
        lblCheckingStatus.SetBounds(6, 16, 380, 20)
        prgBarChecking.SetBounds(6, 40, 380, 20)
        prgBarChecking.Style = ProgressBarStyle.Marquee
        Controls.Add(lblCheckingStatus)
        Controls.Add(prgBarChecking)
        Size = New System.Drawing.Size(400, 500)
    End Sub

    Public Sub New(ByRef ApplicationUpdater As nsApplicationUpdater, ByRef LabUpdater As nsLabUpdater, ByRef CommandUpdater As nsCommandSetUpdater)
        Me.New()
        _nsAppUpdater = ApplicationUpdater
        _nsLabUpdater = LabUpdater
        _nsCommandUpdater = CommandUpdater
    End Sub

    Public Property ApplicationUpdater() As nsApplicationUpdater
        Get
            Return _nsAppUpdater
        End Get
        Set(ByVal value As nsApplicationUpdater)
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

    Public Sub CheckForUpdates_Async()
        If worker.IsBusy Then Exit Sub
        lblCheckingStatus.Text = "Checking for updates..."
        worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Each updater keeps what it finds (FilesToUpdate, NewCommandSetAvailable, UpdateList) for
    ''' the list and download steps.
    ''' </summary>
    Private Sub worker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles worker.DoWork
        _nsAppUpdater.CreateUpdateList()
        _nsCommandUpdater.NewCommandSetAvailable = _nsCommandUpdater.IsNewCommandSetAvailable(_nsCommandUpdater.PathToCommandSet, _nsCommandUpdater.ProductSku)
        _nsLabUpdater.CreateUpdateList()
    End Sub

    Private Sub worker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles worker.RunWorkerCompleted
        Dim message As String = "Check for updates complete."
        If e.Error IsNot Nothing Then
            log.Info("Error checking for updates: " & e.Error.ToString())
            message = e.Error.Message
        End If
        lblCheckingStatus.Text = message
        RaiseEvent CheckForUpdatesComplete(message)
    End Sub

End Class
