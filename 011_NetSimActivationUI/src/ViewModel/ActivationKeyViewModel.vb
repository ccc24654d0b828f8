' Wraps one ActivationKey for binding. Key, Sku and activation state are read directly from the
' wrapped object, and edits to Key are written back into it. This class does not remove keys
' itself: the delete command raises RemoveKey carrying the wrapped key, and the owner handles
' removal. Deletion is disabled for blank keys, while activation runs, and for keys already
' activated.
Imports System.Windows.Input
Imports System.ComponentModel
Imports nsEngine.Activation
Imports NetSim.Activation.UI.Common
Imports NetSim.Activation.UI.Model

Namespace ViewModel
    Public Class ActivationKeyViewModel
        Inherits ViewModelBase

#Region "Constructors"

        Public Sub New(ByVal key As ActivationKey)
            ' Rejects a null key up front, because every property and the delete check dereference
            ' mKey.
            ThrowIf.Argument.IsNull(key, "key")
            mKey = key

            ' Notified after the key is stored, so bindings attached to this instance pick up the
            ' wrapped Key and Sku.
            Me.NotifyPropertyChanged("Key")
            Me.NotifyPropertyChanged("Sku")
        End Sub

#End Region

#Region "Events"

        Public Event RemoveKey As EventHandler(Of ActivationKeyRemovedEventArgs)

#End Region

#Region "Properties"

        Public ReadOnly Property ActivationKey() As ActivationKey
            Get
                Return mKey
            End Get
        End Property

        Public ReadOnly Property KeyIsNullOrEmpty As Boolean
            Get
                Return String.IsNullOrEmpty(mKey.Key)
            End Get
        End Property

        Public Property Key() As String
            Get
                Return mKey.Key
            End Get
            Set(ByVal value As String)
                ' The comparison suppresses notifications when nothing changed. KeyIsNullOrEmpty
                ' is announced too because it is derived from Key.
                If value <> mKey.Key Then
                    mKey.Key = value
                    Me.NotifyPropertyChanged("Key")
                    Me.NotifyPropertyChanged("KeyIsNullOrEmpty")
                End If
            End Set
        End Property

        Public ReadOnly Property Sku() As String
            Get
                ' No setter and no notification of its own, so a Sku written into the wrapped key
                ' elsewhere shows only when bindings re-read this property.
                Return mKey.Sku
            End Get
        End Property

        Public ReadOnly Property IsActivated() As Boolean
            Get
                ' Derived from the wrapped status on each read; a status change elsewhere raises
                ' no notification here.
                Return mKey.Status = ActivationKey.ActivationKeyState.Activated
            End Get
        End Property

        Public Property IsActivating() As Boolean
            Get
                Return mIsActivating
            End Get
            Set(value As Boolean)
                ' Only a real change is stored and announced. This flag also feeds
                ' CanExecuteDeleteKeyCommand.
                If value <> mIsActivating Then
                    mIsActivating = value
                    NotifyPropertyChanged("IsActivating")
                End If
            End Set
        End Property

#End Region

#Region "Commands"

        ''' <summary>
        ''' Returns a command that deletes an activation key
        ''' </summary>
        Public ReadOnly Property DeleteKeyCommand As ICommand
            Get
                If mDeleteKeyCommand Is Nothing Then
                    mDeleteKeyCommand = New CommandBase(AddressOf Me.ExecuteDeleteKeyCommand, _
                                                        AddressOf Me.CanExecuteDeleteKeyCommand)
                End If

                Return mDeleteKeyCommand
            End Get
        End Property
        Private mDeleteKeyCommand As ICommand

#End Region

#Region "Methods"

        Private Sub ExecuteDeleteKeyCommand(ByVal parameters As Object)
            'trigger removal of key from list
            RaiseEvent RemoveKey(Me, New ActivationKeyRemovedEventArgs With {.ActivationKey = mKey})
        End Sub

        Private Function CanExecuteDeleteKeyCommand(ByVal parameters As Object) As Boolean
            ' Deletion is refused while the key is blank, while activation is under way, or once
            ' the key is Activated. This keeps activated keys in the list.
            If String.IsNullOrEmpty(mKey.Key) OrElse mIsActivating OrElse mKey.Status = ActivationKey.ActivationKeyState.Activated Then
                Return False
            End If

            Return True
        End Function

#End Region

#Region "Fields"

        Private mKey As ActivationKey
        Private mIsActivating As Boolean

#End Region

    End Class
End Namespace
