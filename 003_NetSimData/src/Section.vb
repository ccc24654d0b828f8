''' <summary>
''' Wraps a Section entity and its ordered labs. Labs is built on first read from the entity's
''' section-lab links in Ordinal order, each wrapped as a Lab, and then cached. Additions to and
''' removals from the repository are mirrored onto the entity's links. Ordinal is read-only publicly
''' and writable only through IOrderable, and equality is decided by entity ID.
''' </summary>
Public Class Section
    Implements IEquatable(Of NetSim.Data.Section)
    Implements IOrderable

    Private WithEvents mLabs As OrderableRepository(Of Lab)
    Private mEntity As NetSim.Data.Entities.Section

    Public ReadOnly Property ID As Guid
        Get
            Return mEntity.ID
        End Get
    End Property

    Public ReadOnly Property ModifiedUtc As Int32
        Get
            Return mEntity.ModifiedUtc
        End Get
    End Property

    Public Property Name As String
        Get
            Return mEntity.Name
        End Get
        Set(ByVal value As String)
            mEntity.Name = value
        End Set
    End Property

    Public ReadOnly Property Ordinal As Integer
        Get
            Return mEntity.Ordinal
        End Get
    End Property

    Public ReadOnly Property Labs As OrderableRepository(Of Lab)
        Get
            If mLabs Is Nothing Then
                Dim items As New List(Of Lab)
                ' Each Lab wraps its link entity, and that SectionLabEntity is what the handlers
                ' below add to or remove from the section.
                For Each sectionLabEntity As Entities.SectionLab In mEntity.SectionLabs.OrderBy(Function(s) s.Ordinal)
                    items.Add(New Lab(sectionLabEntity))
                Next
                Me.mLabs = New OrderableRepository(Of Lab)(items)
            End If
            Return Me.mLabs
        End Get
    End Property

    Friend ReadOnly Property Entity As NetSim.Data.Entities.Section
        Get
            Return mEntity
        End Get
    End Property

    ''' <summary>
    ''' Leaves mEntity Nothing, so any member that reads the entity throws NullReferenceException.
    ''' </summary>
    Friend Sub New()

    End Sub

    Friend Sub New(ByRef pEntity As NetSim.Data.Entities.Section)
        If pEntity Is Nothing Then Throw New ArgumentNullException("pEntity")
        mEntity = pEntity
    End Sub

    ''' <summary>
    ''' Compares entity IDs only; passing Nothing throws NullReferenceException rather than
    ''' returning False.
    ''' </summary>
    Public Overloads Function Equals(ByVal other As NetSim.Data.Section) As Boolean Implements System.IEquatable(Of NetSim.Data.Section).Equals
        Return mEntity.ID = other.mEntity.ID
    End Function

    Private Property IOrderable_Ordinal As Integer Implements IOrderable.Ordinal
        Get
            Return mEntity.Ordinal
        End Get
        Set(ByVal value As Integer)
            mEntity.Ordinal = value
        End Set
    End Property

    Private Sub mLabs_AddEntity(ByVal pItem As Lab) Handles mLabs.AddEntity
        ' A lab without a link entity changes only the repository, not the section's stored links.
        If pItem.SectionLabEntity IsNot Nothing Then
            mEntity.SectionLabs.Add(pItem.SectionLabEntity)
        End If
    End Sub

    Private Sub mLabs_RemoveEntity(ByVal pItem As Lab) Handles mLabs.RemoveEntity
        If pItem.SectionLabEntity IsNot Nothing Then
            mEntity.SectionLabs.Remove(pItem.SectionLabEntity)
        End If
    End Sub

End Class
