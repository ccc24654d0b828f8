' Fills a tree view with a summary of pending updates taken from three updater objects, which come
' through the constructor or the properties before ListAvailableUpdates is called. That method
' builds one top-level node each for command sets, labs and application files. It sets the form's
' message by whether any category has work, and hangs one child per application file under the
' application node. Each step has its own Try block that logs at Info level and moves on, so a
' failure in one category does not stop the others being shown. UpdatesAvailable reports the
' result of the last listing.
Imports log4net

Public Class ListUpdates

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(ListUpdates))
    Private WithEvents _nsAppUpdater As NetsimUpdater.nsApplicationUpdater
    Private _nsLabUpdater As NetsimUpdater.nsLabUpdater
    Private _nsCommandUpdater As NetsimUpdater.nsCommandSetUpdater
    ''' <summary>
    ''' Reset to False at the start of each listing and set True by any category with pending work;
    ''' read through UpdatesAvailable.
    ''' </summary>
    Private _updatesAvailable As Boolean = False

    Public ReadOnly Property UpdatesAvailable() As Boolean
        Get
            Return _updatesAvailable
        End Get
    End Property

    Public Property ApplicationUpdater() As NetsimUpdater.nsApplicationUpdater
        Get
            Return _nsAppUpdater
        End Get
        Set(ByVal value As NetsimUpdater.nsApplicationUpdater)
            _nsAppUpdater = value
        End Set
    End Property

    Public Property LabUpdater() As NetsimUpdater.nsLabUpdater
        Get
            Return _nsLabUpdater
        End Get
        Set(ByVal value As NetsimUpdater.nsLabUpdater)
            _nsLabUpdater = value
        End Set
    End Property

    Public Property CommandUpdater() As NetsimUpdater.nsCommandSetUpdater
        Get
            Return _nsCommandUpdater
        End Get
        Set(ByVal value As NetsimUpdater.nsCommandSetUpdater)
            _nsCommandUpdater = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Stores the three updaters before InitializeComponent runs; the ByRef parameters are only
    ''' read here, never reassigned.
    ''' </summary>
    Public Sub New(ByRef ApplicationUpdater As NetsimUpdater.nsApplicationUpdater, ByRef LabUpdater As NetsimUpdater.nsLabUpdater, ByRef CommandUpdater As NetsimUpdater.nsCommandSetUpdater)
        MyBase.New()

        Me._nsAppUpdater = ApplicationUpdater
        Me._nsCommandUpdater = CommandUpdater
        Me._nsLabUpdater = LabUpdater
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Clears and rebuilds the tree on every call, so repeated calls do not stack nodes; the
    ''' application and lab lists are read once here and reused below.
    ''' </summary>
    Sub ListAvailableUpdates()

        Dim appFiles As List(Of NetsimUpdaterShared.nsFileInfo) = _nsAppUpdater.FilesToUpdate
        Dim labFiles As List(Of List(Of String)) = _nsLabUpdater.UpdateList
        ' Summed across all lab groups; for example, groups of 3, 0 and 2 files give 5.
        Dim labFileCount As Long = 0
        Dim oAppNode, oCommandNode, oLabNode As System.Windows.Forms.TreeNode

        trvwListUpdates.Nodes.Clear()
        _updatesAvailable = False

        Try
            ' Command sets expose only a flag, so this node shows no file count when a new set is
            ' available.
            If _nsCommandUpdater.NewCommandSetAvailable Then
                oCommandNode = New Windows.Forms.TreeNode("New Command Set Available")
                _updatesAvailable = True
            Else
                oCommandNode = New Windows.Forms.TreeNode("Command Set Updates (0)")
            End If
        Catch ex As Exception
            log.Info("Could not initialize command set tree node: " & ex.ToString)
        End Try

        Try
            If Not appFiles Is Nothing AndAlso appFiles.Count > 0 Then
                oAppNode = New Windows.Forms.TreeNode("Application Updates (" & appFiles.Count & ")")
                _updatesAvailable = True
            Else
                oAppNode = New Windows.Forms.TreeNode("Application Updates (0)")
            End If
        Catch ex As Exception
            log.Info("Could not initialize Application Updates tree node: " & ex.ToString)
        End Try

        Try
            If Not labFiles Is Nothing AndAlso labFiles.Count > 0 Then
                ' Lab updates arrive as a list of string lists, and the label counts every inner
                ' entry, not the number of groups.
                For Each f As List(Of String) In labFiles
                    labFileCount += f.Count
                Next

                ' An outer list holding only empty groups still reads as zero and does not mark
                ' updates as available.
                If labFileCount > 0 Then
                    oLabNode = New Windows.Forms.TreeNode("Lab Updates (" & labFileCount & ")")
                    _updatesAvailable = True
                Else
                    oLabNode = New Windows.Forms.TreeNode("Lab Updates (0)")
                End If

            Else
                oLabNode = New Windows.Forms.TreeNode("Lab Updates (0)")
            End If
        Catch ex As Exception
            log.Info("Could not initialize Lab Updates tree node: " & ex.ToString)
        End Try

        ' Decided after all three checks, so any single category with work is enough.
        If _updatesAvailable Then
            lblUpdatesMessage.Text = "The following updates are available:"
        Else
            lblUpdatesMessage.Text = "There are no updates available at this time."
        End If

        ' Nodes are added as command set, lab, then application. The child loop below adds to the
        ' application node directly.
        Try
            trvwListUpdates.Nodes.Add(oCommandNode)
        Catch ex As Exception
            log.Info("Could not populate Command Set tree node: " & ex.ToString)
        End Try

        Try
            trvwListUpdates.Nodes.Add(oLabNode)
        Catch ex As Exception
            log.Info("Could not populate Lab Updates tree node: " & ex.ToString)
        End Try

        Try
            trvwListUpdates.Nodes.Add(oAppNode)

        Catch ex As Exception
            log.Info("Could not populate Application Updates tree node: " & ex.ToString)
        End Try

        Try
            ' Runs over appFiles even when it is empty; if it is Nothing the loop throws and the
            ' outer Catch logs it, leaving the application node without children.
            For Each f As NetsimUpdaterShared.nsFileInfo In appFiles
                Dim oFileNode As System.Windows.Forms.TreeNode
                ' Null entries are skipped without logging, while a failure on one file is logged
                ' and the loop continues with the next.
                If Not f Is Nothing Then
                    Try
                        ' FileSize is shown as is with a KB suffix, so a file named a.dll with
                        ' size 12 appears as a.dll (12 KB).
                        oFileNode = New Windows.Forms.TreeNode(f.FileName & " (" & f.FileSize & " KB)")
                        oAppNode.Nodes.Add(oFileNode)
                    Catch ex As Exception
                        log.Info("Could not add file child node to tree. " & ex.ToString)
                    End Try
                End If
            Next
        Catch ex As Exception
            log.Info("Could not populate child nodes for application updates: " & ex.ToString)
        End Try

    End Sub

End Class
