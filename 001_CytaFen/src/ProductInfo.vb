' Carries one product's licensing data as a serializable record whose values cannot change after
' construction: the public constructor sets every field once, and the properties only read them
' back, with no setters or other logic.
Imports log4net
<Serializable()> _
Public Class ProductInfo


    Private _sku As String
    Private _activationKey As String
    Private _productType As ProductTypeEnum
    Private _name As String
    Private _activated As Boolean
    Private _responseCode As String
    Private _description As String
    ''' <summary>
    ''' Private, so outside code cannot build an empty instance and must pass all seven values.
    ''' </summary>
    Private Sub New()

    End Sub


    ''' <summary>
    ''' The argument order differs from the field order: productType comes first, and description
    ''' sits between name and activated.
    ''' </summary>
    Public Sub New(ByVal productType As ProductTypeEnum, ByVal sku As String, ByVal activationKey As String, ByVal name As String, ByVal description As String, ByVal activated As Boolean, ByVal responseCode As String)
        _sku = sku
        _activationKey = activationKey
        _productType = productType
        _name = name
        _activated = activated
        _responseCode = responseCode
        _description = description
    End Sub

    ''' <summary>
    ''' Typed Object although the backing field is a String, so callers receive the string typed as
    ''' Object; SKU and Name do the same.
    ''' </summary>
    Public ReadOnly Property Description() As Object
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property SKU() As Object
        Get
            Return _sku
        End Get
    End Property

    Public ReadOnly Property Name() As Object
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Activated() As Boolean
        Get
            'if product is Activated = True then return True
            Return _activated

        End Get
    End Property
    Public ReadOnly Property ProductType() As ProductTypeEnum
        Get
            Return _productType
        End Get
    End Property

    ''' <summary>
    ''' Has no access modifier, so it is Public by VB's default for property declarations.
    ''' </summary>
    ReadOnly Property ActivationKey() As String
        Get
            Return _activationKey
        End Get
    End Property

    ReadOnly Property ResponseCode() As String
        Get
            Return _responseCode
        End Get
    End Property

    ''' <summary>
    ''' Members start at 1, so an unset value of 0 matches neither. LicensedAccessPrivledge is the
    ''' engine's name for APPLICATION.
    ''' </summary>
    Public Enum ProductTypeEnum
        APPLICATION = 1
        CONTENT = 2
        LicensedAccessPrivledge = APPLICATION
    End Enum
End Class
