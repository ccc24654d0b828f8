' Registers the program's file types on a background thread and reports the end through the
' Complete event of the threaded-operation interface. Start creates a cancellable
' BackgroundWorker. Its DoWork handler acts only when the user settings mark a first run: it
' registers two extensions through SetFileAssociation and then notifies the Explorer shell.
' RunWorkerCompleted raises Complete whether or not any registration succeeded. SetFileAssociation
' returns True on success, and False after logging a failed registry write.
Imports System
Imports System.IO
Imports System.ComponentModel

Public Class FileAssociationWorker
    Implements IThreadedOperation

    Private WithEvents mWorker As BackgroundWorker
    Public Event Complete() Implements IThreadedOperation.Complete
    Private FileAssocSuccess As Boolean

    ''' <summary>
    ''' Does nothing if Start has not yet created the worker.
    ''' </summary>
    Public Sub Cancel() Implements IThreadedOperation.Cancel
        If (mWorker IsNot Nothing) Then
            mWorker.CancelAsync()
        End If
    End Sub

    Public Sub Start() Implements IThreadedOperation.Start
        mWorker = New BackgroundWorker
        mWorker.WorkerSupportsCancellation = True
        mWorker.RunWorkerAsync()
    End Sub

    Private Sub mWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles mWorker.DoWork
        If (Common.MyUserSettings().IsFirstRun) Then
            FileAssocSuccess = SetFileAssociation("bsn", "Selnero NetSim network file", "Selnero Network File")
            FileAssocSuccess = SetFileAssociation("lab", "Selnero NetSim lab file", "Selnero Lab File")
            FileAssociation.NotifyExplorerShellChanged()
        End If
    End Sub

    Private Sub mWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        RaiseEvent Complete()
    End Sub

    Public Function SetFileAssociation(ByVal extension As String, ByVal fullName As String, ByVal properName As String) As Boolean

        Dim lAssoc As New FileAssociation
        ' The arguments are checked before any registry work. An empty string is rejected the same
        ' way as Nothing, both with ArgumentNullException.
        If String.IsNullOrEmpty(extension) Then
            Throw New ArgumentNullException("extension")
        End If
        If String.IsNullOrEmpty(fullName) Then
            Throw New ArgumentNullException("fullName")
        End If
        If String.IsNullOrEmpty(properName) Then
            Throw New ArgumentNullException("properName")
        End If
        Try
            lAssoc.Extension = extension
            lAssoc.ContentType = "application/netsim"
            lAssoc.FullName = fullName
            lAssoc.ProperName = properName
            lAssoc.IconPath = "C:\Projects\NetSim\NetSim.UI\Icons\NetSim_XP_64x64.ico"
            ' The open verb runs this executable with the opened path quoted as %1, so
            ' NetSimStartupArgs receives that path as the first argument.
            lAssoc.AddCommand("open", """" & Reflection.Assembly.GetExecutingAssembly.Location & """ ""%1""")
            lAssoc.Create()
            Return True
        Catch ex As System.UnauthorizedAccessException
            Application.Logger.Warn(String.Format("Could not register file association '{0}' for unauthorized access.", extension))
        Catch ex As System.Exception
            Application.Logger.Error(ex.ToString)
        End Try
        Return False
    End Function

End Class
