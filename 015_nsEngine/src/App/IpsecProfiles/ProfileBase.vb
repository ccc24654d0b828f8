Namespace App.IpsecProfiles
    ''' <summary>
    ''' A crypto profile as the configuration writer reads it: name, description and transform sets.
    ''' </summary>
    Friend MustInherit Class ProfileBase
        Public ReadOnly Property Name() As String
            Get
                Return DirectCast(Me, IpsecProfile).GetName()
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return DirectCast(Me, IpsecProfile).GetDescription()
            End Get
        End Property

        Public ReadOnly Property TransformSets() As IEnumerable(Of String)
            Get
                Return DirectCast(Me, IpsecProfile).GetTransformSets()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The device's crypto configuration, as a profile checks its transform-set names against it.
    ''' </summary>
    Friend Interface ICommandHost
        Function TransformSetExists(ByVal name As String) As Boolean
    End Interface

    ''' <summary>
    ''' The device's crypto configuration, as a tunnel looks up its IPsec profile by name.
    ''' </summary>
    Friend Interface ICommandEventSource
        Function FindProfileByName(ByVal name As String) As IpsecProfile
    End Interface
End Namespace
