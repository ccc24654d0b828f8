Imports nsEngine

Namespace EigrpRouting

''' <summary>
''' Represents a collection of EIGRP instances that share an instance name.
''' </summary>
Public Class RoutingProcess

    ''' <summary>
    ''' Instantiates a new instance name object.
    ''' </summary>
    ''' <param name="name">The configured name.</param>
    Public Sub New(name As String)
        ' An empty name is refused with ArgumentNullException, just as Nothing is.
        If String.IsNullOrEmpty(name) Then
            Throw New ArgumentNullException("name")
        Else
            Me.mName = name
            Me.mFamilies = New Generic.List(Of IRouterConfigurator)
        End If
    End Sub

    Private mName As String

    ''' <summary>
    ''' Gets the configured name.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return Me.mName
        End Get
    End Property

    Private mFamilies As Generic.List(Of IRouterConfigurator)
    Private mActive As Boolean

    ''' <summary>
    ''' Gets or sets a value indicating whether the 
    ''' named instance set should push updates to 
    ''' all interfaces assigned to it.
    ''' </summary>
    Public Property Active() As Boolean
        Get
            Return Me.mActive
        End Get
        Set(ByVal value As Boolean)
            ' Only stores the value; a change triggers nothing else here.
            If value <> Me.mActive Then ' Check that the value changed.
                Me.mActive = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the configured instances that share the instance name.
    ''' </summary>
    Friend ReadOnly Property AddressFamilies() As Generic.IEnumerable(Of IRouterConfigurator)
        Get
            Return Me.mFamilies
        End Get
    End Property

    ''' <summary>
    ''' ApplyConfig runs with Automatic before the instance is added, so if it throws, the family is
    ''' not added. Duplicates are not checked.
    ''' </summary>
    Friend Sub AddFamily(ByVal TheRoot As router_type, ByVal Instance As IRouterConfigurator)
        Instance.ApplyConfig(TheRoot, ConfigResult.Automatic)
        Me.mFamilies.Add(Instance)
    End Sub

    ''' <summary>
    ''' Removes the first matching entry. An instance not in the list is ignored without an error.
    ''' </summary>
    Friend Sub RemoveFamily(ByVal Instance As IRouterConfigurator)
        Me.mFamilies.Remove(Instance)
    End Sub

End Class

End Namespace
