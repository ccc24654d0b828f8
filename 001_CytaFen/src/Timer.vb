' Wraps System.Timers.Timer for COM clients, passing Enabled and Interval straight through and
' re-raising each Elapsed tick as OnTimer.
Imports System.Runtime.InteropServices
Imports log4net

''' <summary>
''' this class is a wrapper for .Net timer class because the Enabled property cannot be set via COM
''' </summary>
''' <remarks></remarks>
<ComClass(Timer.ClassId, Timer.InterfaceId, Timer.EventsId)> _
Public Class Timer

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(Timer))
    Public Const ClassId As String = "2ad5c557-6377-4e8a-b9bc-737e6577ea6b"
    Public Const InterfaceId As String = "deae5505-3f92-4dd4-8023-9aaf4ca365f5"
    Public Const EventsId As String = "8c0a034f-7f96-4b82-8c49-8809999a0457"

    Private WithEvents mTimer As Timers.Timer

    Public Event OnTimer()

    Public Sub New()
        ' Created here so the properties never meet Nothing; a new Timers.Timer starts disabled
        ' with a 100 ms interval and repeats once enabled.
        mTimer = New Timers.Timer
    End Sub
    Public Property Enabled() As Boolean
        Get
            Return mTimer.Enabled
        End Get
        Set(ByVal value As Boolean)
            mTimer.Enabled = value
        End Set
    End Property
    Public Property Interval() As Double
        Get
            Return mTimer.Interval
        End Get
        Set(ByVal value As Double)
            mTimer.Interval = value
        End Set
    End Property
    Private Sub mTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimer.Elapsed
        ' No SynchronizingObject is set, so this runs on a thread-pool thread, and OnTimer
        ' handlers run there too.
        RaiseEvent OnTimer()
    End Sub
End Class
