Option Strict On
Option Explicit On


Namespace labaccesswcf

    ''' <summary>
    ''' The lab access service contract that LabAccessClient talks to: the endpoint named
    ''' labaccesswcf.ILabAccess in the application configuration file.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="labaccesswcf.ILabAccess")>  _
    Public Interface ILabAccess

        <System.ServiceModel.OperationContractAttribute()>  _
        Function RetrieveEcommerceSkus() As String()

        <System.ServiceModel.OperationContractAttribute()>  _
        Function RetrieveLabPacks(ByVal sku As String) As String()

        <System.ServiceModel.OperationContractAttribute()>  _
        Function RetrieveLabPackList(ByVal EcommerceSKU As String) As String()

        <System.ServiceModel.OperationContractAttribute()>  _
        Function GetLabPackHash(ByVal labSku As String) As Byte()

        <System.ServiceModel.OperationContractAttribute()>  _
        Function GetDBDescription() As String

        <System.ServiceModel.OperationContractAttribute()>  _
        Function GetDBDescription2(ByVal activatedProducts As String) As String

        <System.ServiceModel.OperationContractAttribute()>  _
        Function GetDBDescription3(ByVal activatedProducts As String()) As String

        <System.ServiceModel.OperationContractAttribute()>  _
        Function GetDBRecords(ByVal serializedListOfRecords As String) As String

        <System.ServiceModel.OperationContractAttribute()>  _
        Function GetDBRecordsBytes(ByVal serializedListOfRecords As String) As Byte()

        <System.ServiceModel.OperationContractAttribute()>  _
        Function RetrieveLabPack(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey As Byte()) As Byte()
    End Interface
End Namespace
