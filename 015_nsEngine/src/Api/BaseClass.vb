Namespace Api
''' <summary>
''' Tracks availability and mode for a named component. Each On* method raises its event only when
''' the state actually changes, so repeated calls do nothing.
''' </summary>
Public MustInherit Class StatefulComponent
    Implements IItemSource
    Private _componentName As String
    Protected _availability As AvailabilityState
    Protected _mode As ModeState
    Protected _enabled As Boolean
    Public Event AvailabilityLost As EventHandler(Of AvailabilityEventArgs)
    Public Event AvailabilityGained As EventHandler(Of AvailabilityEventArgs)
    Public Event ModeEngaged As EventHandler(Of ModeEventArgs)
    Public Event ModeReleased As EventHandler(Of ModeEventArgs)
    Public Event ModeIdled As EventHandler(Of ModeIdleEventArgs)
    Public Event MessageRaised As EventHandler(Of MessageEventArgs)

    Public ReadOnly Property ComponentName() As String
        Get
            Return Me._componentName
        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            Return Me._enabled
        End Get
        Set(ByVal value As Boolean)
            ' Events fire before _enabled is updated, so handlers still see the previous Enabled
            ' value. Disabling raises the loss of availability first and the idle event second.
            If value <> Me._enabled Then
                If value Then
                    Me.OnModeEngaged()
                Else
                    Me.OnAvailabilityLost()
                    Me.OnModeIdled()
                End If
                Me._enabled = value
            End If
        End Set
    End Property

    Public ReadOnly Property Mode() As ModeState
        Get
            Return Me._mode
        End Get
    End Property

    Public ReadOnly Property Availability() As AvailabilityState
        Get
            Return Me._availability
        End Get
    End Property

    Private _registry As NotifierBase

    Protected ReadOnly Property Registry() As NotifierBase
        Get
            Return Me._registry
        End Get
    End Property

    Protected Sub New(ByVal name As String)
        ' An empty name is rejected with ArgumentNullException as well as a null one.
        If String.IsNullOrEmpty(name) Then
            Throw New ArgumentNullException("name")
        End If

        Me._componentName = name

        ' Changes in the registry are re-raised as Notified, with this component as the sender.
        Me._registry = New BufferedNotifier
        AddHandler Me._registry.Changed, New EventHandler(Of EventArgs)(AddressOf OnRegistryChanged)
    End Sub

    Protected Overridable Sub OnAvailabilityGained()
        If Me._availability <> AvailabilityState.Connected Then
            Me._availability = AvailabilityState.Connected
            RaiseEvent AvailabilityGained(Me, New AvailabilityEventArgs)
        End If
    End Sub

    Protected Overridable Sub OnAvailabilityLost()
        If Me._availability <> AvailabilityState.Disconnected Then
            Me._availability = AvailabilityState.Disconnected
            RaiseEvent AvailabilityLost(Me, New AvailabilityEventArgs)
        End If
    End Sub

    Protected Overridable Sub OnModeEngaged()
        If Me._mode <> ModeState.Connected Then
            Me._mode = ModeState.Connected
            RaiseEvent ModeEngaged(Me, New ModeEventArgs)
        End If
    End Sub

    Protected Overridable Sub OnModeReleased()
        If Me._mode <> ModeState.Disconnected Then
            Me._mode = ModeState.Disconnected
            RaiseEvent ModeReleased(Me, New ModeEventArgs)
        End If
    End Sub

    Protected Overridable Sub OnModeIdled()
        If Me._mode <> ModeState.ListFilled Then
            Me._mode = ModeState.Disconnected
            RaiseEvent ModeIdled(Me, New ModeIdleEventArgs)
        End If
    End Sub

    Protected Sub RaiseMessage(ByVal e As String)
        RaiseEvent MessageRaised(Me, New MessageEventArgs(e))
    End Sub

    Protected Sub RaiseMessage(ByVal e As MessageEventArgs)
        RaiseEvent MessageRaised(Me, e)
    End Sub


    Public Event Notified As EventHandler(Of EventArgs) Implements IItemSource.Notified

    ''' <summary>
    ''' Relays the registry's own EventArgs unchanged to the Notified subscribers.
    ''' </summary>
    Private Sub OnRegistryChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent Notified(Me, e)
    End Sub

    ''' <summary>
    ''' Flush copies the registry's items into a fresh list, so callers never hold the registry's
    ''' own storage.
    ''' </summary>
    Private Function GetItems() As IEnumerable(Of InterfaceBinderBase) Implements IItemSource.packet_queue
        Dim list As New List(Of InterfaceBinderBase)
        Me._registry.Flush(list)
        Return list
    End Function

    Private ReadOnly Property Name2() As String Implements IItemSource.name_pretty
        Get
            Return Me._componentName
        End Get
    End Property
End Class

Public Class AvailabilityEventArgs
    Inherits EventArgs
    Public Property Reason() As String
End Class

Public Class ModeIdleEventArgs
    Inherits EventArgs
    Public Property Reason() As String
End Class

Public Class ModeEventArgs
    Inherits EventArgs
    Public Property Reason() As String
End Class

Public Class MessageEventArgs
    Inherits EventArgs

    Public Property Message() As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal message As String)
        Me.Message = message
    End Sub
End Class
End Namespace
