' Maps the NetSimDataModel Product entity, the parent end of the ProductLabPacks association. Sku
' and ModifiedUtc are stored in fields whose setters notify the change tracker around each write.
' The LabPacks collection comes from the RelationshipManager under the LabPacks role, while
' LabPack.Product reads the Products role of the same association. A change made through either
' side is therefore seen from the other.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace Entities
#Region " NetSimDataModel.Product "
'''<summary>
''' No Metadata Documentation available.
'''</summary>
<EdmEntityTypeAttribute(NamespaceName:="NetSimDataModel", Name:="Product")> _
<DataContractAttribute(isReference:=true)> _
<Serializable()> _
Public Class Product
    Inherits EntityObject
#Region "Factory Method"

    '''<summary>
    ''' Create a new Product object.
    '''</summary>
    '''<param name="id">Initial value of the ID property.</param>
    '''<param name="sku">Initial value of the Sku property.</param>
    '''<param name="modifiedUtc">Initial value of the ModifiedUtc property.</param>
    Public Shared Function CreateProduct(id As Global.System.Guid, sku As String, modifiedUtc As Integer) As Product
        ' Only ID, Sku and ModifiedUtc are required, so a new product starts with an empty
        ' LabPacks collection.
        Dim newProduct As Product = New Product()
        newProduct.ID = id
        newProduct.Sku = sku
        newProduct.ModifiedUtc = modifiedUtc
        Return newProduct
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
            ' The key is compared first, so re-setting the current ID sends no change
            ' notification, unlike Sku and ModifiedUtc, which report every assignment.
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
    Public Property Sku As String
        Get
            Return _Sku
        End Get
        Set(value As String)
            ReportPropertyChanging("Sku")
            ' Sku is non-nullable, so SetValidValue with false throws on Nothing.
            _Sku = StructuralObject.SetValidValue(value, false)
            ReportPropertyChanged("Sku")
        End Set
    End Property
    Private _Sku As String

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

    <XmlIgnoreAttribute()> _
    <SoapIgnoreAttribute()> _
    <DataMemberAttribute()> _
    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "ProductLabPacks", "LabPacks")> _
    Public Property LabPacks() As EntityCollection(Of LabPack)
        Get
            ' The role name LabPacks and the association name must stay in step with the attribute
            ' above and with LabPack.Product, or the manager looks up the wrong end.
            Return DirectCast(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of LabPack)("NetSimDataModel.ProductLabPacks", "LabPacks")
        End Get
        Set(value As System.Data.Objects.DataClasses.EntityCollection(Of LabPack))
            ' A Nothing value leaves the current collection in place.
            If (Not (value) Is Nothing) Then
                DirectCast(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of LabPack)("NetSimDataModel.ProductLabPacks", "LabPacks", value)
            End If
        End Set
    End Property


#End Region
End Class
#End Region
End Namespace
