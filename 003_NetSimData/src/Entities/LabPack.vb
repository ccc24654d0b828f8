' Maps the NetSimDataModel LabPack entity for the Entity Framework object context. Scalar columns
' live in private fields, and each setter wraps its write in ReportPropertyChanging and
' ReportPropertyChanged so the context's change tracker records the edit. Related rows are not
' stored here. The Sections collection and the Product reference are taken from the entity's
' RelationshipManager by association and role name. Those strings must match the
' EdmRelationshipNavigationPropertyAttribute on each property and the opposite ends declared in
' Section and Product.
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
#Region " NetSimDataModel.LabPack "
'''<summary>
''' No Metadata Documentation available.
'''</summary>
<EdmEntityTypeAttribute(NamespaceName:="NetSimDataModel", Name:="LabPack")> _
<DataContractAttribute(isReference:=true)> _
<Serializable()> _
Public Class LabPack
    Inherits EntityObject
#Region "Factory Method"

    '''<summary>
    ''' Create a new LabPack object.
    '''</summary>
    '''<param name="id">Initial value of the ID property.</param>
    '''<param name="productID">Initial value of the ProductID property.</param>
    '''<param name="name">Initial value of the Name property.</param>
    '''<param name="ordinal">Initial value of the Ordinal property.</param>
    '''<param name="modifiedUtc">Initial value of the ModifiedUtc property.</param>
    Public Shared Function CreateLabPack(id As Global.System.Guid, productID As Global.System.Guid, name As String, ordinal As Integer, modifiedUtc As Integer) As LabPack
        ' Values go through the public setters, so a Nothing name fails here just as a later
        ' assignment would; Product and Sections are left unlinked.
        Dim newLabPack As LabPack = New LabPack()
        newLabPack.ID = id
        newLabPack.ProductID = productID
        newLabPack.Name = name
        newLabPack.Ordinal = ordinal
        newLabPack.ModifiedUtc = modifiedUtc
        Return newLabPack
    End Function

#End Region
#Region "Primitive Properties"

    ''' <summary>
    ''' Only the key setter skips equal values, so assigning the ID it already holds raises no
    ''' change notification; every other setter reports each write, even an unchanged one.
    ''' </summary>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=true, IsNullable:=false)> _
    <DataMemberAttribute()> _
    Public Property ID As Global.System.Guid
        Get
            Return _ID
        End Get
        Set(value As Global.System.Guid)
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
    Public Property ProductID As Global.System.Guid
        Get
            Return _ProductID
        End Get
        Set(value As Global.System.Guid)
            ReportPropertyChanging("ProductID")
            _ProductID = StructuralObject.SetValidValue(value)
            ReportPropertyChanged("ProductID")
        End Set
    End Property
    Private _ProductID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=false, IsNullable:=false)> _
    <DataMemberAttribute()> _
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            ReportPropertyChanging("Name")
            ' Passing false marks Name as non-nullable, so SetValidValue throws on Nothing instead
            ' of storing a null; an empty string is accepted.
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
    ''' XmlIgnore and SoapIgnore keep XML and SOAP serializers out of the related entities, while
    ''' DataMember keeps them for the data contract serializer, whose isReference setting on the
    ''' class lets it write the LabPack–Section cycle without looping.
    ''' </summary>
    <XmlIgnoreAttribute()> _
    <SoapIgnoreAttribute()> _
    <DataMemberAttribute()> _
    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "LabPackSections", "Sections")> _
    Public Property Sections() As EntityCollection(Of Section)
        Get
            ' Returns the live collection for the Sections role of LabPackSections;
            ' Section.LabPack reads the opposite role, so adding a section here and setting its
            ' LabPack there describe the same link.
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of Section)("NetSimDataModel.LabPackSections", "Sections")
        End Get
        Set(value As System.Data.Objects.DataClasses.EntityCollection(Of Section))
            ' Nothing is ignored rather than clearing the collection; InitializeRelatedCollection
            ' attaches a supplied collection, as when a deserialized graph is rebuilt.
            If (Not (value) Is Nothing) Then
                DirectCast(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of Section)("NetSimDataModel.LabPackSections", "Sections", value)
            End If
        End Set
    End Property

    <XmlIgnoreAttribute()> _
    <SoapIgnoreAttribute()> _
    <DataMemberAttribute()> _
    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "ProductLabPacks", "Products")> _
    Public Property Product() As Product
        Get
            ' Reads the Value of the same reference that ProductReference exposes, so the result
            ' is Nothing when no product is linked or it has not been loaded.
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Product)("NetSimDataModel.ProductLabPacks", "Products").Value
        End Get
        Set(value As Product)
            ' Assigning Nothing removes the link to the product, and the LabPack drops out of that
            ' product's LabPacks.
            DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Product)("NetSimDataModel.ProductLabPacks", "Products").Value = value
        End Set
    End Property

    <BrowsableAttribute(false)> _
    <DataMemberAttribute()> _
    Public Property ProductReference() As EntityReference(Of Product)
        Get
            ' Gives access to the reference object itself, for example to load the product or test
            ' whether it is loaded, without going through Value.
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Product)("NetSimDataModel.ProductLabPacks", "Products")
        End Get
        Set(value As EntityReference(Of Product))
            If (Not (value) Is Nothing) Then
                DirectCast(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Product)("NetSimDataModel.ProductLabPacks", "Products", value)
            End If
        End Set
    End Property


#End Region
End Class
#End Region
End Namespace
