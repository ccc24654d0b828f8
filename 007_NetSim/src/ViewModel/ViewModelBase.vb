Imports System.Reflection
Imports System.ComponentModel


Namespace ViewModel
''' <summary>
''' Base for view models: property-change notification plus an overridable dispose hook.
''' </summary>
Public MustInherit Class ViewModelBase
    Implements INotifyPropertyChanged
    Implements IDisposable


#Region "Properties"
    Private mDisplayName As String

    Public Overridable Property DisplayName() As String
        Get
            Return Me.mDisplayName
        End Get
        Protected Set(ByVal value As String)
            Me.mDisplayName = value
        End Set
    End Property

#End Region

#Region "INotifyPropertyChanged"

#Region "Debugging Aides"

    ''' <summary>
    ''' Throws if ThrowOnInvalidPropertyName is set and this object does not
    ''' have a public property with the specified name. This 
    ''' method does not exist in a Release build.
    ''' </summary>
    <Conditional("DEBUG")> _
      <DebuggerStepThrough()> _
      Public Sub VerifyPropertyName(ByVal propertyName As String)
        ' Verify that the property name exists
        If TypeDescriptor.GetProperties(Me)(propertyName) Is Nothing Then
            ' A name with no matching public property throws only when ThrowOnInvalidPropertyName
            ' is True. By default it is ignored.
            Dim msg As String = "Invalid property name: " + propertyName
            If ThrowOnInvalidPropertyName Then
                Throw New Exception(msg)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns whether an exception is thrown when an invalid property name
    ''' is passed to the VerifyPropertyName method.
    ''' The default value is false.
    ''' </summary>
    Protected Overridable Property ThrowOnInvalidPropertyName() As Boolean

#End Region

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The name is raised exactly as given. A misspelled name leaves bindings to the real property
    ''' stale.
    ''' </summary>
    Public Sub NotifyPropertyChanged(pPropertyName As String)

        'verify that this property name is valid and force it to be so if compiled in debug
        VerifyPropertyName(pPropertyName)

        Dim e As New PropertyChangedEventArgs(pPropertyName)
        RaiseEvent PropertyChanged(Me, e)

    End Sub

#End Region 'INotifyPropertyChanged

#Region "IDisposible"


    ''' <summary>
    ''' Dispose only forwards to OnDispose, and subclasses do their cleanup there.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Me.OnDispose()
    End Sub

    Protected Overridable Sub OnDispose()
    End Sub

#End Region

End Class
End Namespace
