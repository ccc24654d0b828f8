Imports System.ComponentModel

Namespace ViewModel

    ''' <summary>
    ''' Base for all view models. It raises PropertyChanged by name and gives subclasses a cleanup
    ''' hook through OnDispose.
    ''' </summary>
    Public MustInherit Class ViewModelBase
        Implements INotifyPropertyChanged, IDisposable

        'Warns the developer if this object does not have
        'a public property with the specified name. This
        'method does not exist in a Release build.
        <Diagnostics.Conditional("DEBUG"), Diagnostics.DebuggerStepThrough()> _
        Public Sub VerifyPropertyName(ByVal propertyName As String)

            ' Verify that the property name matches a real,  
            ' public, instance property on this object. 
            If TypeDescriptor.GetProperties(Me)(propertyName) Is Nothing Then

                Dim msg As String = "Invalid property name: " & propertyName

                If Me.ThrowOnInvalidPropertyName Then
                    Throw New Exception(msg)
                Else
                    Debug.Fail(msg)
                End If

            End If

        End Sub

        ''' <summary> 
        ''' Returns whether an exception is thrown, or if a Debug.Fail() is used 
        ''' when an invalid property name is passed to the VerifyPropertyName method. 
        ''' The default value is false, but subclasses used by unit tests might  
        ''' override this property's getter to return true. 
        ''' </summary> 
        Protected Overridable Property ThrowOnInvalidPropertyName() As Boolean

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' The name is not checked here, since VerifyPropertyName is not called. A misspelt name
        ''' raises an event that no binding matches.
        ''' </summary>
        Public Sub NotifyPropertyChanged(ByVal pPropertyName As String)

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pPropertyName))

        End Sub

        Private mDisplayName As String

        ''' <summary>
        ''' Only subclasses can set DisplayName, and it is Nothing until one does.
        ''' </summary>
        Public Overridable Property DisplayName() As String
            Get
                Return Me.mDisplayName
            End Get
            Protected Set(ByVal value As String)
                mDisplayName = value
            End Set
        End Property

        ''' <summary>
        ''' Dispose keeps no disposed flag, so a second call runs OnDispose again.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            OnDispose()
        End Sub

        Protected Overridable Sub OnDispose()
        End Sub


    End Class

End Namespace
