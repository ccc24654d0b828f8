' Wraps an Entities.Curriculum so callers see its ID, Name and ModifiedUtc, while only code in the
' same assembly can build one or reach the entity itself.
Imports NetSim.Data.Entities
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses

Public Class Curriculum
    Private mEntity As Entities.Curriculum

    Public ReadOnly Property ID() As Guid
        Get
            Return mEntity.ID
        End Get
    End Property

    Public Property Name() As String
        Get
            Return mEntity.Name
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so setting "" over a Nothing
            ' name writes nothing to the entity.
            If mEntity.Name <> value Then mEntity.Name = value
        End Set
    End Property

    Friend ReadOnly Property Entity() As Entities.Curriculum
        Get
            Return mEntity
        End Get
    End Property

    Public ReadOnly Property ModifiedUtc() As Integer
        Get
            Return mEntity.ModifiedUtc
        End Get
    End Property

    Friend Sub New(ByVal pEntity As Entities.Curriculum)
        If pEntity Is Nothing Then Throw New ArgumentNullException("pEntity")
        mEntity = pEntity
    End Sub
End Class
