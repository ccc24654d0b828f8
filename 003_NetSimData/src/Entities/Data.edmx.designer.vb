Imports System.ComponentModel
Imports System.Data.EntityClient
Imports System.Data.Objects
Imports System.Data.Objects.DataClasses
Imports System.Xml.Serialization
Imports System.Runtime.Serialization

Namespace Entities
Public Class NetSimDataEntities
    Inherits ObjectContext

    #Region "Constructors"

    '''<summary>
    '''Initializes a new NetSimDataEntities object using the connection string found in the 'NetSimDataEntities' section of the application configuration file.
    '''</summary>
    Public Sub New()
        MyBase.New("name=NetSimDataEntities", "NetSimDataEntities")
        Me.ContextOptions.LazyLoadingEnabled = True
        OnContextCreated()
    End Sub

    '''<summary>
    '''Initialize a new NetSimDataEntities object.
    '''</summary>
    Public Sub New(ByVal connectionString As String)
        MyBase.New(connectionString, "NetSimDataEntities")
        Me.ContextOptions.LazyLoadingEnabled = True
        OnContextCreated()
    End Sub

    '''<summary>
    '''Initialize a new NetSimDataEntities object.
    '''</summary>
    Public Sub New(ByVal connection As EntityConnection)
        MyBase.New(connection, "NetSimDataEntities")
        Me.ContextOptions.LazyLoadingEnabled = True
        OnContextCreated()
    End Sub

    #End Region

    #Region "Partial Methods"

    Partial Private Sub OnContextCreated()
    End Sub

    #End Region

    #Region "ObjectSet Properties"

    Public ReadOnly Property Curriculums() As ObjectSet(Of Curriculum)
        Get
            If (Me._Curriculums Is Nothing) Then
                Me._Curriculums = MyBase.CreateObjectSet(Of Curriculum)("Curriculums")
            End If
            Return Me._Curriculums
        End Get
    End Property
    Private _Curriculums As ObjectSet(Of Curriculum)

    Public ReadOnly Property Files() As ObjectSet(Of File)
        Get
            If (Me._Files Is Nothing) Then
                Me._Files = MyBase.CreateObjectSet(Of File)("Files")
            End If
            Return Me._Files
        End Get
    End Property
    Private _Files As ObjectSet(Of File)

    Public ReadOnly Property LabCurriculums() As ObjectSet(Of LabCurriculum)
        Get
            If (Me._LabCurriculums Is Nothing) Then
                Me._LabCurriculums = MyBase.CreateObjectSet(Of LabCurriculum)("LabCurriculums")
            End If
            Return Me._LabCurriculums
        End Get
    End Property
    Private _LabCurriculums As ObjectSet(Of LabCurriculum)

    Public ReadOnly Property LabPacks() As ObjectSet(Of LabPack)
        Get
            If (Me._LabPacks Is Nothing) Then
                Me._LabPacks = MyBase.CreateObjectSet(Of LabPack)("LabPacks")
            End If
            Return Me._LabPacks
        End Get
    End Property
    Private _LabPacks As ObjectSet(Of LabPack)

    Public ReadOnly Property Labs() As ObjectSet(Of Lab)
        Get
            If (Me._Labs Is Nothing) Then
                Me._Labs = MyBase.CreateObjectSet(Of Lab)("Labs")
            End If
            Return Me._Labs
        End Get
    End Property
    Private _Labs As ObjectSet(Of Lab)

    Public ReadOnly Property Products() As ObjectSet(Of Product)
        Get
            If (Me._Products Is Nothing) Then
                Me._Products = MyBase.CreateObjectSet(Of Product)("Products")
            End If
            Return Me._Products
        End Get
    End Property
    Private _Products As ObjectSet(Of Product)

    Public ReadOnly Property SectionLabs() As ObjectSet(Of SectionLab)
        Get
            If (Me._SectionLabs Is Nothing) Then
                Me._SectionLabs = MyBase.CreateObjectSet(Of SectionLab)("SectionLabs")
            End If
            Return Me._SectionLabs
        End Get
    End Property
    Private _SectionLabs As ObjectSet(Of SectionLab)

    Public ReadOnly Property Sections() As ObjectSet(Of Section)
        Get
            If (Me._Sections Is Nothing) Then
                Me._Sections = MyBase.CreateObjectSet(Of Section)("Sections")
            End If
            Return Me._Sections
        End Get
    End Property
    Private _Sections As ObjectSet(Of Section)

    #End Region
    #Region "AddTo Methods"

    ''' <summary>
    ''' Deprecated Method for adding a new object to the Curriculums EntitySet. Consider using the .Add method of the associated ObjectSet(Of T) property instead.
    ''' </summary>
    Public Sub AddToCurriculums(ByVal curriculum As Curriculum)
        MyBase.AddObject("Curriculums", curriculum)
    End Sub

    ''' <summary>
    ''' Deprecated Method for adding a new object to the Files EntitySet. Consider using the .Add method of the associated ObjectSet(Of T) property instead.
    ''' </summary>
    Public Sub AddToFiles(ByVal file As File)
        MyBase.AddObject("Files", file)
    End Sub

    ''' <summary>
    ''' Deprecated Method for adding a new object to the LabCurriculums EntitySet. Consider using the .Add method of the associated ObjectSet(Of T) property instead.
    ''' </summary>
    Public Sub AddToLabCurriculums(ByVal labCurriculum As LabCurriculum)
        MyBase.AddObject("LabCurriculums", labCurriculum)
    End Sub

    ''' <summary>
    ''' Deprecated Method for adding a new object to the LabPacks EntitySet. Consider using the .Add method of the associated ObjectSet(Of T) property instead.
    ''' </summary>
    Public Sub AddToLabPacks(ByVal labPack As LabPack)
        MyBase.AddObject("LabPacks", labPack)
    End Sub

    ''' <summary>
    ''' Deprecated Method for adding a new object to the Labs EntitySet. Consider using the .Add method of the associated ObjectSet(Of T) property instead.
    ''' </summary>
    Public Sub AddToLabs(ByVal lab As Lab)
        MyBase.AddObject("Labs", lab)
    End Sub

    ''' <summary>
    ''' Deprecated Method for adding a new object to the Products EntitySet. Consider using the .Add method of the associated ObjectSet(Of T) property instead.
    ''' </summary>
    Public Sub AddToProducts(ByVal product As Product)
        MyBase.AddObject("Products", product)
    End Sub

    ''' <summary>
    ''' Deprecated Method for adding a new object to the SectionLabs EntitySet. Consider using the .Add method of the associated ObjectSet(Of T) property instead.
    ''' </summary>
    Public Sub AddToSectionLabs(ByVal sectionLab As SectionLab)
        MyBase.AddObject("SectionLabs", sectionLab)
    End Sub

    ''' <summary>
    ''' Deprecated Method for adding a new object to the Sections EntitySet. Consider using the .Add method of the associated ObjectSet(Of T) property instead.
    ''' </summary>
    Public Sub AddToSections(ByVal section As Section)
        MyBase.AddObject("Sections", section)
    End Sub

    #End Region

End Class

#Region "Entities"

<EdmEntityTypeAttribute(NamespaceName:="NetSimDataModel", Name:="Curriculum")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Partial Public Class Curriculum
    Inherits EntityObject

    #Region "Factory Method"

    ''' <summary>
    ''' Create a new Curriculum object.
    ''' </summary>
    ''' <param name="id">Initial value of ID.</param>
    ''' <param name="name">Initial value of Name.</param>
    ''' <param name="modifiedUtc">Initial value of ModifiedUtc.</param>
    Public Shared Function CreateCurriculum(ByVal id As Global.System.Guid, ByVal name As Global.System.String, ByVal modifiedUtc As Global.System.Int32) As Curriculum
        Dim curriculum As New Curriculum()
        curriculum.ID = id
        curriculum.Name = name
        curriculum.ModifiedUtc = modifiedUtc
        Return curriculum
    End Function

    #End Region
    #Region "Primitive Properties"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ID As Global.System.Guid
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Guid)
            If (Me._ID <> value) Then
                Me.ReportPropertyChanging("ID")
                Me._ID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("ID")
            End If
        End Set
    End Property
    Private _ID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Name As Global.System.String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Name")
            Me._Name = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ModifiedUtc As Global.System.Int32
        Get
            Return Me._ModifiedUtc
        End Get
        Set(ByVal value As Integer)
            Me.ReportPropertyChanging("ModifiedUtc")
            Me._ModifiedUtc = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ModifiedUtc")
        End Set
    End Property
    Private _ModifiedUtc As Integer

    #End Region
    #Region "Navigation Properties"

    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "CurriculumLabs", "LabCurriculums")>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    Public Property LabCurriculums() As EntityCollection(Of LabCurriculum)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of LabCurriculum)("NetSimDataModel.CurriculumLabs", "LabCurriculums")
        End Get
        Set(ByVal value As EntityCollection(Of LabCurriculum))

            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of LabCurriculum)("NetSimDataModel.CurriculumLabs", "LabCurriculums", value)
            End If
        End Set
    End Property

    #End Region

End Class

<EdmEntityTypeAttribute(NamespaceName:="NetSimDataModel", Name:="File")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Partial Public Class File
    Inherits EntityObject

    #Region "Factory Method"

    ''' <summary>
    ''' Create a new File object.
    ''' </summary>
    ''' <param name="id">Initial value of ID.</param>
    ''' <param name="labID">Initial value of LabID.</param>
    ''' <param name="name">Initial value of Name.</param>
    ''' <param name="size">Initial value of Size.</param>
    ''' <param name="data">Initial value of Data.</param>
    ''' <param name="fileType">Initial value of FileType.</param>
    ''' <param name="ordinal">Initial value of Ordinal.</param>
    ''' <param name="modifiedUtc">Initial value of ModifiedUtc.</param>
    Public Shared Function CreateFile(ByVal id As Global.System.Guid, ByVal labID As Global.System.Guid, ByVal name As Global.System.String, ByVal size As Global.System.Int32, ByVal data As Global.System.Byte(), ByVal fileType As Global.System.Int32, ByVal ordinal As Global.System.Int32, ByVal modifiedUtc As Global.System.Int32) As File
        Dim file As New File()
        file.ID = id
        file.LabID = labID
        file.Name = name
        file.Size = size
        file.Data = data
        file.FileType = fileType
        file.Ordinal = ordinal
        file.ModifiedUtc = modifiedUtc
        Return file
    End Function

    #End Region
    #Region "Primitive Properties"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ID As Global.System.Guid
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Guid)
            If (Me._ID <> value) Then
                Me.ReportPropertyChanging("ID")
                Me._ID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("ID")
            End If
        End Set
    End Property
    Private _ID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property LabID As Global.System.Guid
        Get
            Return Me._LabID
        End Get
        Set(ByVal value As Guid)
            Me.ReportPropertyChanging("LabID")
            Me._LabID = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("LabID")
        End Set
    End Property
    Private _LabID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Name As Global.System.String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Name")
            Me._Name = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Size As Global.System.Int32
        Get
            Return Me._Size
        End Get
        Set(ByVal value As Integer)
            Me.ReportPropertyChanging("Size")
            Me._Size = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Size")
        End Set
    End Property
    Private _Size As Integer

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Data As Global.System.Byte()
        Get
            Return StructuralObject.GetValidValue(Me._Data)
        End Get
        Set(ByVal value As Byte())
            Me.ReportPropertyChanging("Data")
            Me._Data = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Data")
        End Set
    End Property
    Private _Data As Byte()

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property FileType As Global.System.Int32
        Get
            Return Me._FileType
        End Get
        Set(ByVal value As Integer)
            Me.ReportPropertyChanging("FileType")
            Me._FileType = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("FileType")
        End Set
    End Property
    Private _FileType As Integer

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Ordinal As Global.System.Int32
        Get
            Return Me._Ordinal
        End Get
        Set(ByVal value As Integer)
            Me.ReportPropertyChanging("Ordinal")
            Me._Ordinal = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("Ordinal")
        End Set
    End Property
    Private _Ordinal As Integer

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ModifiedUtc As Global.System.Int32
        Get
            Return Me._ModifiedUtc
        End Get
        Set(ByVal value As Integer)
            Me.ReportPropertyChanging("ModifiedUtc")
            Me._ModifiedUtc = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ModifiedUtc")
        End Set
    End Property
    Private _ModifiedUtc As Integer

    #End Region
    #Region "Navigation Properties"

    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "LabFiles", "Labs")>
    <XmlIgnoreAttribute()>
    <DataMemberAttribute()>
    <SoapIgnoreAttribute()>
    Public Property Lab() As Lab
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Lab)("NetSimDataModel.LabFiles", "Labs").Value
        End Get
        Set(ByVal value As Lab)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Lab)("NetSimDataModel.LabFiles", "Labs").Value = value
        End Set
    End Property

    <BrowsableAttribute(False)>
    <DataMemberAttribute()>
    Public Property LabReference() As EntityReference(Of Lab)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Lab)("NetSimDataModel.LabFiles", "Labs")
        End Get
        Set(ByVal value As EntityReference(Of Lab))

            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Lab)("NetSimDataModel.LabFiles", "Labs", value)
            End If
        End Set
    End Property

    #End Region

End Class

<EdmEntityTypeAttribute(NamespaceName:="NetSimDataModel", Name:="Lab")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Partial Public Class Lab
    Inherits EntityObject

    #Region "Factory Method"

    ''' <summary>
    ''' Create a new Lab object.
    ''' </summary>
    ''' <param name="id">Initial value of ID.</param>
    ''' <param name="name">Initial value of Name.</param>
    ''' <param name="description">Initial value of Description.</param>
    ''' <param name="modifiedUtc">Initial value of ModifiedUtc.</param>
    Public Shared Function CreateLab(ByVal id As Global.System.Guid, ByVal name As Global.System.String, ByVal description As Global.System.String, ByVal modifiedUtc As Global.System.Int32) As Lab
        Dim lab As New Lab()
        lab.ID = id
        lab.Name = name
        lab.Description = description
        lab.ModifiedUtc = modifiedUtc
        Return lab
    End Function

    #End Region
    #Region "Primitive Properties"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ID As Global.System.Guid
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Guid)
            If (Me._ID <> value) Then
                Me.ReportPropertyChanging("ID")
                Me._ID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("ID")
            End If
        End Set
    End Property
    Private _ID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Name As Global.System.String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Name")
            Me._Name = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Name")
        End Set
    End Property
    Private _Name As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property Description As Global.System.String
        Get
            Return Me._Description
        End Get
        Set(ByVal value As String)
            Me.ReportPropertyChanging("Description")
            Me._Description = StructuralObject.SetValidValue(value, False)
            Me.ReportPropertyChanged("Description")
        End Set
    End Property
    Private _Description As String

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ModifiedUtc As Global.System.Int32
        Get
            Return Me._ModifiedUtc
        End Get
        Set(ByVal value As Integer)
            Me.ReportPropertyChanging("ModifiedUtc")
            Me._ModifiedUtc = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ModifiedUtc")
        End Set
    End Property
    Private _ModifiedUtc As Integer

    #End Region
    #Region "Navigation Properties"

    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "LabFiles", "Files")>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    Public Property Files() As EntityCollection(Of File)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of File)("NetSimDataModel.LabFiles", "Files")
        End Get
        Set(ByVal value As EntityCollection(Of File))

            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of File)("NetSimDataModel.LabFiles", "Files", value)
            End If
        End Set
    End Property

    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "LabCurriculums1", "LabCurriculums")>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    Public Property LabCurriculums() As EntityCollection(Of LabCurriculum)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of LabCurriculum)("NetSimDataModel.LabCurriculums1", "LabCurriculums")
        End Get
        Set(ByVal value As EntityCollection(Of LabCurriculum))

            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of LabCurriculum)("NetSimDataModel.LabCurriculums1", "LabCurriculums", value)
            End If
        End Set
    End Property

    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "LabSections", "SectionLabs")>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    Public Property SectionLabs() As EntityCollection(Of SectionLab)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedCollection(Of SectionLab)("NetSimDataModel.LabSections", "SectionLabs")
        End Get
        Set(ByVal value As EntityCollection(Of SectionLab))

            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedCollection(Of SectionLab)("NetSimDataModel.LabSections", "SectionLabs", value)
            End If
        End Set
    End Property

    #End Region

End Class

<EdmEntityTypeAttribute(NamespaceName:="NetSimDataModel", Name:="LabCurriculum")>
<Serializable()>
<DataContractAttribute(IsReference:=True)>
Partial Public Class LabCurriculum
    Inherits EntityObject

    #Region "Factory Method"

    ''' <summary>
    ''' Create a new LabCurriculum object.
    ''' </summary>
    ''' <param name="labID">Initial value of LabID.</param>
    ''' <param name="curriculumID">Initial value of CurriculumID.</param>
    ''' <param name="modifiedUtc">Initial value of ModifiedUtc.</param>
    ''' <param name="id">Initial value of ID.</param>
    Public Shared Function CreateLabCurriculum(ByVal labID As Global.System.Guid, ByVal curriculumID As Global.System.Guid, ByVal modifiedUtc As Global.System.Int32, ByVal id As Global.System.Guid) As LabCurriculum
        Dim labCurriculum As New LabCurriculum()
        labCurriculum.LabID = labID
        labCurriculum.CurriculumID = curriculumID
        labCurriculum.ModifiedUtc = modifiedUtc
        labCurriculum.ID = id
        Return labCurriculum
    End Function

    #End Region
    #Region "Primitive Properties"

    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property LabID As Global.System.Guid
        Get
            Return Me._LabID
        End Get
        Set(ByVal value As Guid)
            If (Me._LabID <> value) Then
                Me.ReportPropertyChanging("LabID")
                Me._LabID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("LabID")
            End If
        End Set
    End Property
    Private _LabID As Global.System.Guid

    <DataMemberAttribute()>
    <EdmScalarPropertyAttribute(EntityKeyProperty:=True, IsNullable:=False)>
    Public Property CurriculumID As Global.System.Guid
        Get
            Return Me._CurriculumID
        End Get
        Set(ByVal value As Guid)
            If (Me._CurriculumID <> value) Then
                Me.ReportPropertyChanging("CurriculumID")
                Me._CurriculumID = StructuralObject.SetValidValue(value)
                Me.ReportPropertyChanged("CurriculumID")
            End If
        End Set
    End Property
    Private _CurriculumID As Global.System.Guid

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ModifiedUtc As Global.System.Int32
        Get
            Return Me._ModifiedUtc
        End Get
        Set(ByVal value As Integer)
            Me.ReportPropertyChanging("ModifiedUtc")
            Me._ModifiedUtc = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ModifiedUtc")
        End Set
    End Property
    Private _ModifiedUtc As Integer

    <EdmScalarPropertyAttribute(EntityKeyProperty:=False, IsNullable:=False)>
    <DataMemberAttribute()>
    Public Property ID As Global.System.Guid
        Get
            Return Me._ID
        End Get
        Set(ByVal value As Guid)
            Me.ReportPropertyChanging("ID")
            Me._ID = StructuralObject.SetValidValue(value)
            Me.ReportPropertyChanged("ID")
        End Set
    End Property
    Private _ID As Global.System.Guid

    #End Region
    #Region "Navigation Properties"

    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "CurriculumLabs", "Curriculums")>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    Public Property Curriculum() As Curriculum
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Curriculum)("NetSimDataModel.CurriculumLabs", "Curriculums").Value
        End Get
        Set(ByVal value As Curriculum)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Curriculum)("NetSimDataModel.CurriculumLabs", "Curriculums").Value = value
        End Set
    End Property

    <DataMemberAttribute()>
    <BrowsableAttribute(False)>
    Public Property CurriculumReference() As EntityReference(Of Curriculum)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Curriculum)("NetSimDataModel.CurriculumLabs", "Curriculums")
        End Get
        Set(ByVal value As EntityReference(Of Curriculum))

            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Curriculum)("NetSimDataModel.CurriculumLabs", "Curriculums", value)
            End If
        End Set
    End Property

    <EdmRelationshipNavigationPropertyAttribute("NetSimDataModel", "LabCurriculums1", "Labs")>
    <XmlIgnoreAttribute()>
    <SoapIgnoreAttribute()>
    <DataMemberAttribute()>
    Public Property Lab() As Lab
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Lab)("NetSimDataModel.LabCurriculums1", "Labs").Value
        End Get
        Set(ByVal value As Lab)
            CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Lab)("NetSimDataModel.LabCurriculums1", "Labs").Value = value
        End Set
    End Property

    <DataMemberAttribute()>
    <BrowsableAttribute(False)>
    Public Property LabReference() As EntityReference(Of Lab)
        Get
            Return CType(Me, IEntityWithRelationships).RelationshipManager.GetRelatedReference(Of Lab)("NetSimDataModel.LabCurriculums1", "Labs")
        End Get
        Set(ByVal value As EntityReference(Of Lab))

            If value IsNot Nothing Then
                CType(Me, IEntityWithRelationships).RelationshipManager.InitializeRelatedReference(Of Lab)("NetSimDataModel.LabCurriculums1", "Labs", value)
            End If
        End Set
    End Property

    #End Region

End Class


#End Region
End Namespace
