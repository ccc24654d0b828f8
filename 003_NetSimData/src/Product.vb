''' <summary>
''' Wraps a Product entity and exposes its Sku, ID, modification stamp and lab packs. LabPacks is
''' built on first read from the entity's lab packs in Ordinal order and then cached. The
''' repository's AddEntity and RemoveEntity events are mirrored into the entity's collection, so
''' changes made through the repository reach the entity.
''' </summary>
Public Class Product

    Private mEntity As NetSim.Data.Entities.Product
    Private WithEvents mLabPacks As OrderableRepository(Of LabPack)

    Public ReadOnly Property LabPacks As OrderableRepository(Of LabPack)
        Get
            ' Built only once, so lab packs added to the entity outside this repository afterwards
            ' are not seen through it.
            If mLabPacks Is Nothing Then
                Dim items As New List(Of NetSim.Data.LabPack)
                For Each labPackEntity As NetSim.Data.Entities.LabPack In mEntity.LabPacks.OrderBy(Function(lp) lp.Ordinal)
                    items.Add(New LabPack(labPackEntity))
                Next
                mLabPacks = New OrderableRepository(Of NetSim.Data.LabPack)(items)
            End If
            Return mLabPacks
        End Get
    End Property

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

    Public Property Sku As String
        Get
            Return mEntity.Sku
        End Get
        Set(ByVal value As String)
            mEntity.Sku = value
        End Set
    End Property

    Friend ReadOnly Property Entity As NetSim.Data.Entities.Product
        Get
            Return mEntity
        End Get
    End Property

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Rejects Nothing, since every member reads through mEntity.
    ''' </summary>
    Friend Sub New(ByRef pEntity As NetSim.Data.Entities.Product)
        If pEntity Is Nothing Then Throw New ArgumentNullException("pEntity")
        mEntity = pEntity
    End Sub

    Private Sub mLabPacks_AddEntity(ByVal pItem As LabPack) Handles mLabPacks.AddEntity
        mEntity.LabPacks.Add(pItem.Entity)
    End Sub

    Private Sub mLabPacks_RemoveEntity(ByVal pItem As LabPack) Handles mLabPacks.RemoveEntity
        mEntity.LabPacks.Remove(pItem.Entity)
    End Sub

End Class
