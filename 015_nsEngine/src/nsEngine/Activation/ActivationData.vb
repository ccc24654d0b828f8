Option Explicit On 
Imports System.Collections.Generic
Namespace nsEngine.Activation
	''' <summary>
	''' Holds the sign-in credentials and the product list for one activation request.
	''' </summary>
	Public Class ActivationData
		Private _Username As String
		Private _Password As String
		Private _Products As List(Of Product)
		Public Property Username() As String
			Get
				Return _Username
			End Get
			Set(ByVal Value As String)
				_Username = Value
			End Set
		End Property
		Public Property Password() As String
			Get
				Return _Password
			End Get
			Set(ByVal Value As String)
				_Password = Value
			End Set
		End Property
		Public Property Products() As List(Of Product)
			Get
				Return _Products
			End Get
			Set(ByVal Value As List(Of Product))
				_Products = Value
			End Set
		End Property
		''' <summary>
		''' The list starts empty rather than Nothing, so callers can add products straight away.
		''' </summary>
		Public Sub New()
			Products = New List(Of Product)
		End Sub
	End Class
	''' <summary>
	''' A product doubles as its own equality comparer, so any instance can be passed to Distinct or
	''' a keyed collection to compare products.
	''' </summary>
	Public Class Product
		Implements IEqualityComparer(Of Product)
		Private _Key As String
		Private _Sku As String
		Public Property Key() As String
			Get
				Return _Key
			End Get
			Set(ByVal Value As String)
				_Key = Value
			End Set
		End Property
		Public Property Sku() As String
			Get
				Return _Sku
			End Get
			Set(ByVal Value As String)
				_Sku = Value
			End Set
		End Property
		Public Sub New()
			'empty constructor
		End Sub
		Public Sub New(ByVal pKey As String)
			Key = pKey
		End Sub
		Public Sub New(ByVal pKey As String, ByVal pSku As String)
			Key = pKey
			Sku = pSku
		End Sub
		''' <summary>
		''' Keys match ignoring case, so "abc" and "ABC" count as the same product. Sku plays no
		''' part in equality. Passing Nothing for either argument throws.
		''' </summary>
		Public Overloads Function Equals(ByVal x As Product, ByVal y As Product) As Boolean Implements IEqualityComparer(Of Product).Equals
			Return (String.Compare(x.Key, y.Key, StringComparison.OrdinalIgnoreCase) = 0)
		End Function
		Public Overloads Function GetHashCode(ByVal obj As Product) As Integer Implements IEqualityComparer(Of Product).GetHashCode
			Return obj.Key.GetHashCode
		End Function
	End Class
	''' <summary>
	''' Every list is created in the constructor, so handlers can read or add to them without null
	''' checks.
	''' </summary>
	Public Class ActivationResultArgs
		Public Property IsSuccess As Boolean
		Private _SuccessfulActivations As List(Of Product)
		Private _FailedActivations As List(Of String)
		Private _Errors As List(Of Exception)
		Public Property SuccessfulActivations() As List(Of Product)
			Get
				Return _SuccessfulActivations
			End Get
			Set(ByVal Value As List(Of Product))
				_SuccessfulActivations = Value
			End Set
		End Property
		Public Property FailedActivations() As List(Of String)
			Get
				Return _FailedActivations
			End Get
			Set(ByVal Value As List(Of String))
				_FailedActivations = Value
			End Set
		End Property
		Public Property Errors() As List(Of Exception)
			Get
				Return _Errors
			End Get
			Set(ByVal Value As List(Of Exception))
				_Errors = Value
			End Set
		End Property
		Public Sub New()
			SuccessfulActivations = New List(Of Product)
			FailedActivations = New List(Of String)
			Errors = New List(Of Exception)
		End Sub
	End Class
	''' <summary>
	''' Compares interop activation records by ActivationKey alone, ignoring case, in the same way
	''' as Product.
	''' </summary>
	Friend Class InteropProductComparer
		Implements IEqualityComparer(Of CytaFen.ActivationData)
		Public Overloads Function Equals(ByVal x As CytaFen.ActivationData, ByVal y As CytaFen.ActivationData) As Boolean _
		Implements IEqualityComparer(Of CytaFen.ActivationData).Equals
			Return (String.Compare(x.ActivationKey, y.ActivationKey, StringComparison.OrdinalIgnoreCase) = 0)
		End Function
		Public Overloads Function GetHashCode(ByVal obj As CytaFen.ActivationData) As Integer _
		Implements IEqualityComparer(Of CytaFen.ActivationData).GetHashCode
			Return obj.ActivationKey.GetHashCode
		End Function
	End Class
End Namespace
