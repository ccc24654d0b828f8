Imports log4net

''' <summary>
''' ComVisible wrapper for .Net Process class
''' </summary>
''' <remarks></remarks>
<ComClass(ProcessControl.ClassId, ProcessControl.InterfaceId, ProcessControl.EventsId)> _
Public Class ProcessControl
    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(ProcessControl))

    ' These  Id's are used to identify this object in a COM client.
    Public Const ClassId As String = "8484BD38-190A-44D4-8E63-0733F423951D"
    Public Const InterfaceId As String = "FB91D29F-2674-44ED-B7DC-6B1048CA424A"
    Public Const EventsId As String = "99765B19-25FE-46F3-9D9B-799ED0FFE504"

    ''' <summary>
    ''' Because this is WithEvents, the Exited handler follows whichever Process object is assigned
    ''' here, including the one Process.Start returns.
    ''' </summary>
    Private WithEvents LaunchableProcess As Process
    Private LaunchableProcessRunning As Boolean

    ' Use events to message the COM client
    Public Event ProcessExited()

    Public Sub New()
        ' The New routine must be public for your
        ' to be seen by COM. It is not necessary to
        ' create an interface. COM clients access
        ' it only through the class interface.
        LaunchableProcessRunning = False
    End Sub

    ''' <summary>
    ''' Returns the id of this process or Nothing if no
    ''' process was launched.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ProcessID() As String
        Get
            ' rv stays Nothing when no process was launched, so a COM client receives a null
            ' string.
            Dim rv As String

            If LaunchableProcess IsNot Nothing Then
                rv = LaunchableProcess.Id.ToString()
            End If

            Return rv
        End Get
    End Property

    ''' <summary>
    ''' Returns the .Net handle of this process or Nothing if no
    ''' process was launched.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ProcessHandle() As String
        Get
            Dim rv As String

            If LaunchableProcess IsNot Nothing Then
                rv = LaunchableProcess.Handle.ToString()
            End If

            Return rv
        End Get
    End Property

    ''' <summary>
    ''' Returns the windows handle of the main window of this process 
    ''' or Nothing if no process was launched.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ProcessMainWindowHandle() As String
        Get
            Dim rv As String

            If LaunchableProcess IsNot Nothing Then
                ' A process without a visible main window yields a zero handle, which returns "0"
                ' and not Nothing.
                rv = LaunchableProcess.MainWindowHandle.ToString()
            End If

            Return rv
        End Get
    End Property

    ''' <summary>
    ''' Start process, with no arguments and with ProcessWindowStyle.Normal
    ''' </summary>
    ''' <param name="pathToProcess"></param>
    ''' <remarks></remarks>
    Public Sub StartProcess(ByVal pathToProcess As String)
        ' An empty string is passed so no arguments reach the process.
        StartProcess(pathToProcess, "", ProcessWindowStyle.Normal)
    End Sub


    ''' <summary>
    ''' Start process with arguments and ProcessWindowStyle.Normal
    ''' </summary>
    ''' <param name="pathToProcess"></param>
    ''' <param name="arguments"></param>
    ''' <remarks></remarks>
    Public Sub StartProcess(ByVal pathToProcess As String, ByVal arguments As String)
        StartProcess(pathToProcess, arguments, ProcessWindowStyle.Normal)
    End Sub

    Public Sub StopProcess(ByVal processName As String)
        Try
            ' Matches by process name without path or ".exe", and kills every matching process,
            ' not only one launched here. If none match, nothing happens.
            Dim nsProcesses As Process() = Process.GetProcessesByName(processName)
            For Each proc As Process In nsProcesses
                Try
                    proc.Kill()
                Catch ex As Exception
                    ' If one Kill fails, the rest of the list is still tried and the COM caller gets
                    ' no error, only a log entry.
                    log.Info(ex.ToString)
                Finally
                    proc.Dispose()
                End Try
            Next
        Catch ex As Exception
            log.Info(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Start a process given the executable name or path,
    ''' arguments (Nothing if no arguments are wanted),
    ''' and the ProcessWindowStyle.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StartProcess(ByVal pathToProcess As String, ByVal arguments As String, ByVal windowStyle As ProcessWindowStyle)
        log.Debug("LaunchableProcessRunning = " & LaunchableProcessRunning)
        Dim processStartupInfo As ProcessStartInfo
        Try

            If LaunchableProcessRunning = False Then
                processStartupInfo = New ProcessStartInfo()
                processStartupInfo.WindowStyle = windowStyle

                processStartupInfo.Arguments = arguments
                processStartupInfo.FileName = pathToProcess
                log.Debug("windowStyle = " & processStartupInfo.WindowStyle)
                log.Debug("Arguments = " & processStartupInfo.Arguments)
                log.Debug("FileName = " & processStartupInfo.FileName)

                ' With the default shell start, Process.Start can return Nothing. In that case the
                ' EnableRaisingEvents line throws, and the catch below logs it.
                LaunchableProcess = Process.Start(processStartupInfo)
                LaunchableProcessRunning = LaunchableProcess IsNot Nothing
                ' Exited is only raised when this is True.
                LaunchableProcess.EnableRaisingEvents = True

            End If

        Catch ex As Exception
            ' Start failures such as a missing file are logged only, so the caller sees no error.
            log.Info(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' With no SynchronizingObject, this runs on a thread-pool thread, so ProcessExited reaches the
    ''' COM client on that thread.
    ''' </summary>
    Private Sub LaunchableProcess_Exited(ByVal sender As Object, ByVal e As System.EventArgs) Handles LaunchableProcess.Exited
        LaunchableProcessRunning = False
        ' After Close the object is cleared, so ProcessID and ProcessHandle then return Nothing.
        LaunchableProcess.Close()
        LaunchableProcess = Nothing
        RaiseEvent ProcessExited()
    End Sub

End Class
