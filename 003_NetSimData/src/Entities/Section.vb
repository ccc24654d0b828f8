' Maps the NetSimDataModel Section entity, which sits between a LabPack and its SectionLab rows.
' Scalar values are kept in fields whose setters raise change notifications for the object
' context. The LabPack reference is read through the LabPacks role of LabPackSections, the
' opposite end of LabPack.Sections. The SectionLabs collection is read through the SectionLabs
' role of SectionLabs1, the opposite end of SectionLab.Section. CreateSection supplies every
' non-nullable scalar in one call, in the order the setters run.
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
#Region " NetSimDataModel.Section "
'''<summary>
''' No Metadata Documentation available.
'''</summary>
<EdmEntityTypeAttribute(NamespaceName:="NetSimDataModel", Name:="Section")> _
<DataContractAttribute(isReference:=true)> _
<Serializable()> _
Public Class Section
    Inherits EntityObject
#Region "Factory Method"

    '''<summary>
    ''' Create a new Section object.
    '''</summary>
    '''<param name="id">Initial value of the ID property.</param>
    '''<param name="labPackID">Initial value of the LabPackID property.</param>
    '''<param name="name">Initial value of the Name property.</param>
    '''<param name="ordinal">Initial value of the Ordinal property.</param>
    '''<param name="modifiedUtc">Initial value of the ModifiedUtc property.</param>
    Public Shared Function CreateSection(id As Global.System.Guid, labPackID As Global.System.Guid, name As String, ordinal As Integer, modifiedUtc As Integer) As Section
        ' LabPackID is set as a plain scalar; the LabPack navigation property stays unset until a
        ' caller links it.
        Dim newSection As Section = New Section()
        newSection.ID = id
        newSection.LabPackID = labPackID
        newSection.Name = name
        newSection.Ordinal = ordinal
        newSection.ModifiedUtc = modifiedUtc
        Return newSection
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
            ' Equal IDs are skipped, so assigning the existing key raises no notification; the
            ' other setters always report, even when the value does not change.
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
    Public Property LabPackID As Global.System.Guid
        Get
            Return _LabPackID
        End Get
        Set(value As Global.System.Guid)
            ' This setter reports the change without comparing values, so writing the same GUID
            ' still marks the property as changing.
            ReportPropertyChanging("LabPackID")
            _LabPackID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("LabPackID")
        End Set
    End Property
    Private _LabPackID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false)> _
    <DataMemberAttribute()> _
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            ReportPropertyChanging("Name")
            ' The false argument makes Name non-nullable: SetValidValue throws on Nothing and
            ' accepts an empty string.
            _Name = StructuralObject.SetValidValue(value, false)
            ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false)> _
    <DataMemberAttribute()> _
    Public Property Ordinal As Integer
        Get
            Return _Ordinal
        End Get
        Set(value As Integer)
            ReportPropertyChanging("Ordinal")
            _Ordinal = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("Ordinal")
        End Set
    End Property
    Private _Ordinal As Integer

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
    ''' Excluded from XML and SOAP serialization but kept as a data member; the class-level
    ''' isReference setting lets the data contract serializer handle the Section–LabPack back
    ''' reference.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    <SoapIgnoreAttribute()> _
    <DataMemberAttribute()> _
    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "LabPackSections", "LabPacks")> _
    Public Property LabPack() As LabPack
        Get
            ' Returns Nothing when the LabPack is unlinked or not yet loaded, since this is just
            ' the Value of LabPackReference.
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of LabPack)("NetSimDataModel.LabPackSections", "LabPacks").Value
        End Get
        Set(value As LabPack)
            ' Setting Nothing breaks the link, and the section then leaves that LabPack's Sections
            ' collection.
            DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of LabPack)("NetSimDataModel.LabPackSections", "LabPacks").Value = value
        End Set
    End Property

    <BrowsableAttribute(false)> _
    <DataMemberAttribute()> _
    Public Property LabPackReference() As EntityReference(Of LabPack)
        Get
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of LabPack)("NetSimDataModel.LabPackSections", "LabPacks")
        End Get
        Set(value As EntityReference(Of LabPack))
            ' Only a non-Nothing reference is installed, so assigning Nothing keeps the existing
            ' reference object.
            If (Not (value) Is Nothing) Then
                DirectCast(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of LabPack)("NetSimDataModel.LabPackSections", "LabPacks", value)
            End If
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    <SoapIgnoreAttribute()> _
    <DataMemberAttribute()> _
    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "SectionLabs1", "SectionLabs")> _
    Public Property SectionLabs() As EntityCollection(Of SectionLab)
        Get
            ' The association name SectionLabs1 and role SectionLabs must match
            ' SectionLab.Section's opposite role Sections, or the two sides stop describing the
            ' same link.
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of SectionLab)("NetSimDataModel.SectionLabs1", "SectionLabs")
        End Get
        Set(value As System.Data.Objects.DataClasses.EntityCollection(Of SectionLab))
            ' Nothing is ignored; the collection is replaced only when a real one is supplied.
            If (Not (value) Is Nothing) Then
                DirectCast(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of SectionLab)("NetSimDataModel.SectionLabs1", "SectionLabs", value)
            End If
        End Set
    End Property


#End Region
End Class
#End Region
End Namespace
