' Wraps a lab pack entity and exposes its sections as an OrderableRepository of Section wrappers,
' built in Ordinal order on the first read of Sections. The repository is held WithEvents, and its
' AddEntity and RemoveEntity events are mirrored onto the entity's Sections collection, keeping
' the entity in step with adds and removes made through the repository. The pack's own ordinal is
' read-only publicly but writable through IOrderable.
Option Strict On
Option Explicit On

Imports System.Linq

''' <summary>
''' Represents a pack of labs that holds ordered sections.
''' </summary>
''' <remarks>
''' Edited - 2012_02_07
''' </remarks>
Public Class LabPack
    Implements IEquatable(Of LabPack)
    Implements IOrderable

#Region "Member Variables"
    Private WithEvents mSections As OrderableRepository(Of Section)
    Private mEntity As Entities.LabPack
#End Region

#Region "Properties"
    Public ReadOnly Property ID As Guid
        Get
            Return mEntity.ID
        End Get
    End Property

    Public ReadOnly Property ModifiedUtc As Integer
        Get
            Return mEntity.ModifiedUtc
        End Get
    End Property

    Public Property Name As String
        Get
            Return mEntity.Name
        End Get
        Set(value As String)
            mEntity.Name = value
        End Set
    End Property

    Public ReadOnly Property Ordinal As Integer
        Get
            Return mEntity.Ordinal
        End Get
    End Property

    Public ReadOnly Property Sections As OrderableRepository(Of Section)
        Get


            ' Built once. Because mSections is WithEvents, this assignment is what connects the
            ' two handlers below.
            If mSections Is Nothing Then
                Dim tmpItems As New List(Of Section)
                For Each s In (From sec In mEntity.Sections
                    Order By sec.Ordinal)

                    tmpItems.Add(New Section(s))
                Next
                mSections = New OrderableRepository(Of Section)(tmpItems)
            End If
            Return mSections
        End Get
    End Property
    ''' <summary>
    ''' Gets the entity for this lab pack
    ''' </summary>
    Friend ReadOnly Property Entity As Entities.LabPack
        Get
            Return mEntity
        End Get
    End Property

#End Region

#Region "Constructors"

    Friend Sub New()
    End Sub

    Friend Sub New(ByRef pEntity As Entities.LabPack)
        If pEntity Is Nothing Then Throw New ArgumentNullException("pEntity")
        mEntity = pEntity

    End Sub

#End Region

#Region "IOrderable Implementation"
    ''' <summary>
    ''' Raised after the repository has given the section its ordinal, so the entity is attached
    ''' already numbered.
    ''' </summary>
    Private Sub mSections_AddEntity(pItem As Section) Handles mSections.AddEntity
        mEntity.Sections.Add(pItem.Entity)
    End Sub

    Private Sub mSections_RemoveEntity(pItem As Section) Handles mSections.RemoveEntity
        mEntity.Sections.Remove(pItem.Entity)


    End Sub
    ''' <summary>
    ''' Equality by entity ID, as in Lab.
    ''' </summary>
    Public Overloads Function Equals(other As LabPack) As Boolean _
      Implements IEquatable(Of LabPack).Equals
        Return Me.mEntity.ID = other.mEntity.ID
    End Function

    ''' <summary>
    ''' Private, so the ordinal is changed only through IOrderable, as OrderableRepository does.
    ''' </summary>
    Private Property IOrderable_Ordinal As Integer Implements IOrderable.Ordinal
        Get
            Return mEntity.Ordinal
        End Get
        Set(value As Integer)
            mEntity.Ordinal = value
        End Set
    End Property

#End Region

End Class
