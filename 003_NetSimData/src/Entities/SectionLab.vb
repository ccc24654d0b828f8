' Maps the NetSimDataModel SectionLab entity, a row that places one lab inside one section. It
' carries SectionID and LabID GUIDs, an Ordinal and an Integer IsLocked flag. Every scalar setter
' notifies the object context around its write. Two references come from the RelationshipManager.
' Section uses the Sections role of SectionLabs1, the opposite end of Section.SectionLabs. Lab
' uses the Labs role of LabSections. Each reference is also exposed as an EntityReference, so
' callers can load it or replace it during deserialization.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization
Imports System.ComponentModel

Namespace Entities
#Region " NetSimDataModel.SectionLab "
'''<summary>
''' No Metadata Documentation available.
'''</summary>
<EdmEntityTypeAttribute(NamespaceName:="NetSimDataModel", Name:="SectionLab")> _
<DataContractAttribute(isReference:=true)> _
<Serializable()> _
Public Class SectionLab
    Inherits EntityObject
#Region "Factory Method"

    '''<summary>
    ''' Create a new SectionLab object.
    '''</summary>
    '''<param name="id">Initial value of the ID property.</param>
    '''<param name="sectionID">Initial value of the SectionID property.</param>
    '''<param name="labID">Initial value of the LabID property.</param>
    '''<param name="ordinal">Initial value of the Ordinal property.</param>
    '''<param name="isLocked">Initial value of the IsLocked property.</param>
    '''<param name="modifiedUtc">Initial value of the ModifiedUtc property.</param>
    Public Shared Function CreateSectionLab(id As Global.System.Guid, sectionID As Global.System.Guid, labID As Global.System.Guid, ordinal As Integer, isLocked As Integer, modifiedUtc As Integer) As SectionLab
        ' All six scalars are required. IsLocked is taken as an Integer rather than a Boolean, so
        ' callers pass a number. Both navigation references start empty.
        Dim newSectionLab As SectionLab = New SectionLab()
        newSectionLab.ID = id
        newSectionLab.SectionID = sectionID
        newSectionLab.LabID = labID
        newSectionLab.Ordinal = ordinal
        newSectionLab.IsLocked = isLocked
        newSectionLab.ModifiedUtc = modifiedUtc
        Return newSectionLab
    End Function

#End Region
#Region "Primitive Properties"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false)> _
    <DataMemberAttribute()> _
    Public Property ID As Global.System.Guid
        Get
            Return _ID
        End Get
        Set(value As Global.System.Guid)
            ' Assigning the current ID again is a no-op with no notification, while each other
            ' setter reports even an unchanged value.
            If (_ID <> value) Then
                ReportPropertyChanging("ID")
                _ID = StructuralObject.SetValidValue(value)
                ReportPropertyChanged("ID")
            End If
        End Set
    End Property
    Private _ID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false)> _
    <DataMemberAttribute()> _
    Public Property SectionID As Global.System.Guid
        Get
            Return _SectionID
        End Get
        Set(value As Global.System.Guid)
            ' The GUID is stored as given; setting SectionID does not update the Section
            ' navigation property in this class.
            ReportPropertyChanging("SectionID")
            _SectionID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("SectionID")
        End Set
    End Property
    Private _SectionID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false)> _
    <DataMemberAttribute()> _
    Public Property LabID As Global.System.Guid
        Get
            Return _LabID
        End Get
        Set(value As Global.System.Guid)
            ' LabID is handled the same way: stored directly, with no cross-check against the Lab
            ' reference.
            ReportPropertyChanging("LabID")
            _LabID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("LabID")
        End Set
    End Property
    Private _LabID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false)> _
    <DataMemberAttribute()> _
    Public Property Ordinal As Integer
        Get
            Return _Ordinal
        End Get
        Set(value As Integer)
            ' Ordinal takes any Integer; no range or uniqueness check happens here.
            ReportPropertyChanging("Ordinal")
            _Ordinal = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("Ordinal")
        End Set
    End Property
    Private _Ordinal As Integer

    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false)> _
    <DataMemberAttribute()> _
    Public Property IsLocked As Integer
        Get
            Return _IsLocked
        End Get
        Set(value As Integer)
            ' IsLocked is stored as any Integer with no range check, so values other than 0 and 1
            ' pass through unchanged.
            ReportPropertyChanging("IsLocked")
            _IsLocked = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("IsLocked")
        End Set
    End Property
    Private _IsLocked As Integer

    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false)> _
    <DataMemberAttribute()> _
    Public Property ModifiedUtc As Integer
        Get
            Return _ModifiedUtc
        End Get
        Set(value As Integer)
            ReportPropertyChanging("ModifiedUtc")
            _ModifiedUtc = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("ModifiedUtc")
        End Set
    End Property
    Private _ModifiedUtc As Integer

#End Region
#Region "Navigation Properties"

    ''' <summary>
    ''' Hidden from XML and SOAP serialization but kept as a data member. The class-level
    ''' isReference setting lets the data contract serializer write shared Lab instances once.
    ''' </summary>
    <SoapIgnoreAttribute()> _
    <XmlIgnoreAttribute()> _
    <DataMemberAttribute()> _
    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "LabSections", "Labs")> _
    Public Property Lab() As Lab
        Get
            ' Returns Nothing when no lab is linked or the reference has not been loaded.
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Lab)("NetSimDataModel.LabSections", "Labs").Value
        End Get
        Set(value As Lab)
            ' Assigning Nothing clears the lab link.
            DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Lab)("NetSimDataModel.LabSections", "Labs").Value = value
        End Set
    End Property

    <DataMemberAttribute()> _
    <BrowsableAttribute(false)> _
    Public Property LabReference() As EntityReference(Of Lab)
        Get
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Lab)("NetSimDataModel.LabSections", "Labs")
        End Get
        Set(value As EntityReference(Of Lab))
            ' A Nothing reference is ignored. InitializeRelatedReference installs a supplied
            ' reference, as when a deserialized graph is rebuilt.
            If (Not (value) Is Nothing) Then
                DirectCast(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Lab)("NetSimDataModel.LabSections", "Labs", value)
            End If
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    <SoapIgnoreAttribute()> _
    <DataMemberAttribute()> _
    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "SectionLabs1", "Sections")> _
    Public Property Section() As Section
        Get
            ' Reads the Sections role of SectionLabs1, whose other end is Section.SectionLabs.
            ' Setting this property and adding to that collection record the same relationship.
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Section)("NetSimDataModel.SectionLabs1", "Sections").Value
        End Get
        Set(value As Section)
            ' Setting Nothing detaches this row from its section and removes it from that
            ' section's SectionLabs.
            DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Section)("NetSimDataModel.SectionLabs1", "Sections").Value = value
        End Set
    End Property

    <DataMemberAttribute()> _
    <BrowsableAttribute(false)> _
    Public Property SectionReference() As EntityReference(Of Section)
        Get
            ' Returns the reference object itself, so callers can load the section or check
            ' whether it is loaded before reading Value.
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Section)("NetSimDataModel.SectionLabs1", "Sections")
        End Get
        Set(value As EntityReference(Of Section))
            ' Nothing is ignored, so the existing reference object stays in place.
            If (Not (value) Is Nothing) Then
                DirectCast(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Section)("NetSimDataModel.SectionLabs1", "Sections", value)
            End If
        End Set
    End Property

#End Region
End Class
#End Region
End Namespace
