' Implements a WCF client for a lab-content service. Each method forwards its arguments unchanged
' to the typed channel that ClientBase builds from the chosen endpoint, and returns the reply as
' is. The constructors only decide where endpoint settings come from: the application
' configuration by name, or an explicit binding and address. No method adds logic, retries or
' caching of its own.
Option Strict On
Option Explicit On


Namespace labaccesswcf
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class LabAccessClient
        Inherits System.ServiceModel.ClientBase(Of NetsimUpdater.labaccesswcf.ILabAccess)
        Implements NetsimUpdater.labaccesswcf.ILabAccess
        
        ''' <summary>
        ''' Uses the ILabAccess endpoint from the configuration file, which must define exactly one
        ''' such endpoint for this constructor to succeed.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The string address replaces the address of the named configuration endpoint while
        ''' keeping its binding.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the endpoint entirely in code, with no lookup in the configuration file.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Public Function RetrieveEcommerceSkus() As String() Implements NetsimUpdater.labaccesswcf.ILabAccess.RetrieveEcommerceSkus
            ' ClientBase opens the channel on first use, so connection failures and service faults
            ' surface from these calls as exceptions.
            Return MyBase.Channel.RetrieveEcommerceSkus
        End Function
        
        Public Function RetrieveLabPacks(ByVal sku As String) As String() Implements NetsimUpdater.labaccesswcf.ILabAccess.RetrieveLabPacks
            Return MyBase.Channel.RetrieveLabPacks(sku)
        End Function
        
        Public Function RetrieveLabPackList(ByVal EcommerceSKU As String) As String() Implements NetsimUpdater.labaccesswcf.ILabAccess.RetrieveLabPackList
            Return MyBase.Channel.RetrieveLabPackList(EcommerceSKU)
        End Function
        
        Public Function GetLabPackHash(ByVal labSku As String) As Byte() Implements NetsimUpdater.labaccesswcf.ILabAccess.GetLabPackHash
            Return MyBase.Channel.GetLabPackHash(labSku)
        End Function
        
        Public Function GetDBDescription() As String Implements NetsimUpdater.labaccesswcf.ILabAccess.GetDBDescription
            Return MyBase.Channel.GetDBDescription
        End Function
        
        Public Function GetDBDescription2(ByVal activatedProducts As String) As String Implements NetsimUpdater.labaccesswcf.ILabAccess.GetDBDescription2
            Return MyBase.Channel.GetDBDescription2(activatedProducts)
        End Function
        
        Public Function GetDBDescription3(ByVal activatedProducts As String()) As String Implements NetsimUpdater.labaccesswcf.ILabAccess.GetDBDescription3
            Return MyBase.Channel.GetDBDescription3(activatedProducts)
        End Function
        
        Public Function GetDBRecords(ByVal serializedListOfRecords As String) As String Implements NetsimUpdater.labaccesswcf.ILabAccess.GetDBRecords
            Return MyBase.Channel.GetDBRecords(serializedListOfRecords)
        End Function
        
        Public Function GetDBRecordsBytes(ByVal serializedListOfRecords As String) As Byte() Implements NetsimUpdater.labaccesswcf.ILabAccess.GetDBRecordsBytes
            Return MyBase.Channel.GetDBRecordsBytes(serializedListOfRecords)
        End Function
        
        ''' <summary>
        ''' Sends the lab pack SKU together with account name, password, product SKU and key bytes
        ''' in one request; the returned bytes are passed back untouched.
        ''' </summary>
        Public Function RetrieveLabPack(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey As Byte()) As Byte() Implements NetsimUpdater.labaccesswcf.ILabAccess.RetrieveLabPack
            Return MyBase.Channel.RetrieveLabPack(labPackSku, userName, password, sku, uniqueKey)
        End Function
    End Class
End Namespace
