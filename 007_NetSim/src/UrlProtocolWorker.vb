Imports System.ComponentModel
Imports Microsoft.Win32

''' <summary>
''' Registers the netsim: link protocol for the current user on the first run, so that a
''' netsim:\\lab-guid link starts NetSim (or hands the lab to the running copy) with the link as
''' its argument. Complete follows whether registration succeeded or not.
''' </summary>
Public Class UrlProtocolWorker
    Implements IThreadedOperation

    Private WithEvents mWorker As BackgroundWorker

    Public Event Complete() Implements IThreadedOperation.Complete

    Public Sub Cancel() Implements IThreadedOperation.Cancel
        If mWorker IsNot Nothing Then mWorker.CancelAsync()
    End Sub

    Public Sub Start() Implements IThreadedOperation.Start
        mWorker = New BackgroundWorker()
        mWorker.WorkerSupportsCancellation = True
        mWorker.RunWorkerAsync()
    End Sub

    Private Sub mWorker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs) Handles mWorker.DoWork
        If Not Common.MyUserSettings().IsFirstRun Then Return
        Try
            Dim lExe As String = Reflection.Assembly.GetExecutingAssembly.Location
            Using lKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Classes\netsim")
                lKey.SetValue("", "URL:Selnero NetSim lab")
                lKey.SetValue("URL Protocol", "")
                Using lCommand As RegistryKey = lKey.CreateSubKey("shell\open\command")
                    lCommand.SetValue("", lExe & " ""%1""")
                End Using
            End Using
        Catch ex As Exception
            Application.Logger.Warn("Could not register the netsim: protocol: " & ex.Message)
        End Try
    End Sub

    Private Sub mWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles mWorker.RunWorkerCompleted
        RaiseEvent Complete()
    End Sub

End Class
