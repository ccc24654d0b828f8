' Calls a remote lab-access SOAP service. Each remote operation has a blocking method and a pair
' of Async overloads. The blocking method passes the operation name and an argument array to
' Invoke and casts the first result element. The Async overloads pass the same name and arguments
' to InvokeAsync, with a completion callback that is created on first use and raises the
' operation's Completed event. The endpoint URL is read from application settings at construction.
' The class keeps one flag of its own, recording whether UseDefaultCredentials was set by a
' caller; the Url setter reads it to decide whether moving off a local endpoint should switch
' default credentials back off.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace labaccess

    ''' <summary>
    ''' The binding name and namespace tie this class to the service description's binding.
    ''' DebuggerStepThrough makes the debugger step over these members rather than into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="LabAccessSoap", [Namespace]:="http://services.selnero.com/netsim9services/")>  _
    Public Class LabAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Each OperationCompleted field holds the delegate handed to InvokeAsync for one
        ''' operation. It stays Nothing until that operation's first Async call, and is then reused
        ''' for every later call.
        ''' </summary>
        Private RetrieveEcommerceSkusOperationCompleted As System.Threading.SendOrPostCallback

        Private RetrieveLabPacksOperationCompleted As System.Threading.SendOrPostCallback

        Private RetrieveLabPackListOperationCompleted As System.Threading.SendOrPostCallback

        Private RetrieveLabPackOperationCompleted As System.Threading.SendOrPostCallback

        Private GetLabPackHashOperationCompleted As System.Threading.SendOrPostCallback

        Private GetDBDescriptionOperationCompleted As System.Threading.SendOrPostCallback

        Private GetDBDescription1OperationCompleted As System.Threading.SendOrPostCallback

        Private GetDBRecordsOperationCompleted As System.Threading.SendOrPostCallback

        Private GetDBRecordsBytesOperationCompleted As System.Threading.SendOrPostCallback

        Private GetDBRecordBytesOperationCompleted As System.Threading.SendOrPostCallback

        Private RetrieveLabListOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' False means default credentials were switched on automatically for a local endpoint, so
        ''' the Url setter may switch them off again. True means a caller chose the value, or the
        ''' endpoint was not local at construction, so Url changes leave credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowed Url setter below, so the credentials rule
            ' applies here as well.
            Me.Url = My.MySettings.Default.Updater_labaccess_LabAccess
            ' A local endpoint turns default credentials on. The next line must come after this
            ' one, because the shadowed UseDefaultCredentials setter marks the flag True and this
            ' branch must leave it False, meaning automatic.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the flag is set True, so later Url changes never clear
                ' credentials on their own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        ''' <summary>
        ''' Shadows hides the base Url only for references typed as this class. Code that sets Url
        ''' through a SoapHttpClientProtocol reference skips the credentials check.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are cleared only when the old URL is local, they were switched on
                ' automatically, and the new URL is not local. Example: the object is built with a
                ' localhost endpoint on port 8080, so credentials are on and the flag is False.
                ' Setting a remote Url then switches them off. If a caller had set
                ' UseDefaultCredentials first, the flag would be True and nothing would change.
                ' AndAlso means the new value is parsed only when the first two conditions hold.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' This writes the base property directly so that the flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Any assignment through this property counts as a caller's choice, even if it sets the
        ''' value it already had.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        Public Event RetrieveEcommerceSkusCompleted As RetrieveEcommerceSkusCompletedEventHandler

        Public Event RetrieveLabPacksCompleted As RetrieveLabPacksCompletedEventHandler

        Public Event RetrieveLabPackListCompleted As RetrieveLabPackListCompletedEventHandler

        Public Event RetrieveLabPackCompleted As RetrieveLabPackCompletedEventHandler

        Public Event GetLabPackHashCompleted As GetLabPackHashCompletedEventHandler

        Public Event GetDBDescriptionCompleted As GetDBDescriptionCompletedEventHandler

        Public Event GetDBDescription1Completed As GetDBDescription1CompletedEventHandler

        Public Event GetDBRecordsCompleted As GetDBRecordsCompletedEventHandler

        Public Event GetDBRecordsBytesCompleted As GetDBRecordsBytesCompletedEventHandler

        Public Event GetDBRecordBytesCompleted As GetDBRecordBytesCompletedEventHandler

        Public Event RetrieveLabListCompleted As RetrieveLabListCompletedEventHandler

        ''' <summary>
        ''' Sends a wrapped, literal SOAP request carrying no parameters, then blocks until the
        ''' reply or a fault arrives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/RetrieveEcommerceSkus", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveEcommerceSkus() As String()
            ' New Object(-1) {} is an empty argument array, matching the operation's zero
            ' parameters.
            Dim results() As Object = Me.Invoke("RetrieveEcommerceSkus", New Object(-1) {})
            ' The service's single return value is the first element of the results array.
            Return CType(results(0),String())
        End Function

        ''' <summary>
        ''' Passes Nothing as the user state, so this call cannot be told apart from other calls
        ''' that also pass Nothing.
        ''' </summary>
        Public Overloads Sub RetrieveEcommerceSkusAsync()
            Me.RetrieveEcommerceSkusAsync(Nothing)
        End Sub

        Public Overloads Sub RetrieveEcommerceSkusAsync(ByVal userState As Object)
            ' The callback is created once and cached in its field, so repeated calls reuse the
            ' same delegate.
            If (Me.RetrieveEcommerceSkusOperationCompleted Is Nothing) Then
                Me.RetrieveEcommerceSkusOperationCompleted = AddressOf Me.OnRetrieveEcommerceSkusOperationCompleted
            End If
            ' Returns at once. The reply is later delivered to the callback, along with userState,
            ' which is also the key that CancelAsync matches on.
            Me.InvokeAsync("RetrieveEcommerceSkus", New Object(-1) {}, Me.RetrieveEcommerceSkusOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs when the asynchronous call finishes, whether it succeeded, failed or was cancelled.
        ''' </summary>
        Private Sub OnRetrieveEcommerceSkusOperationCompleted(ByVal arg As Object)
            ' RetrieveEcommerceSkusCompletedEvent is the delegate field Visual Basic creates
            ' behind the event. With no handler attached, the result and any error are discarded
            ' without notice.
            If (Not (Me.RetrieveEcommerceSkusCompletedEvent) Is Nothing) Then
                ' The base class passes its own InvokeCompletedEventArgs through the untyped
                ' callback argument.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole Results array, the error, the cancel flag and the caller's state are
                ' copied into the operation's own event-args type.
                RaiseEvent RetrieveEcommerceSkusCompleted(Me, New RetrieveEcommerceSkusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends the sku string as the only request parameter and returns the string array from the
        ''' reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/RetrieveLabPacks", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabPacks(ByVal sku As String) As String()
            Dim results() As Object = Me.Invoke("RetrieveLabPacks", New Object() {sku})
            Return CType(results(0),String())
        End Function

        Public Overloads Sub RetrieveLabPacksAsync(ByVal sku As String)
            Me.RetrieveLabPacksAsync(sku, Nothing)
        End Sub

        ''' <summary>
        ''' Same lazy-callback pattern as the other Async methods. The sku travels in a one-element
        ''' argument array.
        ''' </summary>
        Public Overloads Sub RetrieveLabPacksAsync(ByVal sku As String, ByVal userState As Object)
            If (Me.RetrieveLabPacksOperationCompleted Is Nothing) Then
                Me.RetrieveLabPacksOperationCompleted = AddressOf Me.OnRetrieveLabPacksOperationCompleted
            End If
            Me.InvokeAsync("RetrieveLabPacks", New Object() {sku}, Me.RetrieveLabPacksOperationCompleted, userState)
        End Sub

        Private Sub OnRetrieveLabPacksOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to RetrieveLabPacksCompleted, the reply is dropped.
            If (Not (Me.RetrieveLabPacksCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLabPacksCompleted(Me, New RetrieveLabPacksCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The .NET name differs from the wire name. The request element is RetrieveLabPacks2, and
        ''' the returned array is read from the RetrieveLabPacks2Result element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/RetrieveLabPacks2", RequestElementName:="RetrieveLabPacks2", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseElementName:="RetrieveLabPacks2Response", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabPackList(ByVal EcommerceSKU As String) As <System.Xml.Serialization.XmlArrayAttribute("RetrieveLabPacks2Result")> String()
            ' Invoke is given the .NET method name rather than the wire name; the base class looks
            ' up this method's attribute to find the wire names. Renaming the method means
            ' changing this string as well.
            Dim results() As Object = Me.Invoke("RetrieveLabPackList", New Object() {EcommerceSKU})
            Return CType(results(0),String())
        End Function

        Public Overloads Sub RetrieveLabPackListAsync(ByVal EcommerceSKU As String)
            Me.RetrieveLabPackListAsync(EcommerceSKU, Nothing)
        End Sub

        ''' <summary>
        ''' The Async variant uses the same .NET method name, so it hits the same wire operation.
        ''' </summary>
        Public Overloads Sub RetrieveLabPackListAsync(ByVal EcommerceSKU As String, ByVal userState As Object)
            If (Me.RetrieveLabPackListOperationCompleted Is Nothing) Then
                Me.RetrieveLabPackListOperationCompleted = AddressOf Me.OnRetrieveLabPackListOperationCompleted
            End If
            Me.InvokeAsync("RetrieveLabPackList", New Object() {EcommerceSKU}, Me.RetrieveLabPackListOperationCompleted, userState)
        End Sub

        Private Sub OnRetrieveLabPackListOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to RetrieveLabPackListCompleted, the reply is dropped.
            If (Not (Me.RetrieveLabPackListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLabPackListCompleted(Me, New RetrieveLabPackListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Five parameters are serialized in declaration order; uniqueKey is sent as base64 text.
        ''' The reply element is decoded from base64 back into a byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/RetrieveLabPack", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabPack(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The order of this array must match the parameter order of the method signature,
            ' because Invoke maps array positions to parameters.
            Dim results() As Object = Me.Invoke("RetrieveLabPack", New Object() {labPackSku, userName, password, sku, uniqueKey})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub RetrieveLabPackAsync(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte)
            Me.RetrieveLabPackAsync(labPackSku, userName, password, sku, uniqueKey, Nothing)
        End Sub

        ''' <summary>
        ''' Uses the same five-element argument order as the blocking call.
        ''' </summary>
        Public Overloads Sub RetrieveLabPackAsync(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.RetrieveLabPackOperationCompleted Is Nothing) Then
                Me.RetrieveLabPackOperationCompleted = AddressOf Me.OnRetrieveLabPackOperationCompleted
            End If
            Me.InvokeAsync("RetrieveLabPack", New Object() {labPackSku, userName, password, sku, uniqueKey}, Me.RetrieveLabPackOperationCompleted, userState)
        End Sub

        Private Sub OnRetrieveLabPackOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to RetrieveLabPackCompleted, the reply is dropped.
            If (Not (Me.RetrieveLabPackCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLabPackCompleted(Me, New RetrieveLabPackCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends the labSku string and returns the base64-decoded bytes of the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetLabPackHash", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLabPackHash(ByVal labSku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetLabPackHash", New Object() {labSku})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub GetLabPackHashAsync(ByVal labSku As String)
            Me.GetLabPackHashAsync(labSku, Nothing)
        End Sub

        ''' <summary>
        ''' The labSku travels in a one-element argument array, with the callback created on first
        ''' use.
        ''' </summary>
        Public Overloads Sub GetLabPackHashAsync(ByVal labSku As String, ByVal userState As Object)
            If (Me.GetLabPackHashOperationCompleted Is Nothing) Then
                Me.GetLabPackHashOperationCompleted = AddressOf Me.OnGetLabPackHashOperationCompleted
            End If
            Me.InvokeAsync("GetLabPackHash", New Object() {labSku}, Me.GetLabPackHashOperationCompleted, userState)
        End Sub

        Private Sub OnGetLabPackHashOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to GetLabPackHashCompleted, the reply is dropped.
            If (Not (Me.GetLabPackHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetLabPackHashCompleted(Me, New GetLabPackHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes no parameters and returns the reply as a single string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetDBDescription", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBDescription() As String
            Dim results() As Object = Me.Invoke("GetDBDescription", New Object(-1) {})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetDBDescriptionAsync()
            Me.GetDBDescriptionAsync(Nothing)
        End Sub

        ''' <summary>
        ''' The empty argument array matches the zero-parameter blocking call.
        ''' </summary>
        Public Overloads Sub GetDBDescriptionAsync(ByVal userState As Object)
            If (Me.GetDBDescriptionOperationCompleted Is Nothing) Then
                Me.GetDBDescriptionOperationCompleted = AddressOf Me.OnGetDBDescriptionOperationCompleted
            End If
            Me.InvokeAsync("GetDBDescription", New Object(-1) {}, Me.GetDBDescriptionOperationCompleted, userState)
        End Sub

        Private Sub OnGetDBDescriptionOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to GetDBDescriptionCompleted, the reply is dropped.
            If (Not (Me.GetDBDescriptionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBDescriptionCompleted(Me, New GetDBDescriptionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' A second GetDBDescription overload. MessageName GetDBDescription1 gives it its own
        ''' identity within this class. On the wire it uses the GetDBDescription_2 request and
        ''' response elements, and its string result comes from GetDBDescription_2Result.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="GetDBDescription1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetDBDescription_2", RequestElementName:="GetDBDescription_2", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseElementName:="GetDBDescription_2Response", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBDescription(ByVal activatedProducts As String) As <System.Xml.Serialization.XmlElementAttribute("GetDBDescription_2Result")> String
            ' Invoke is given the message name GetDBDescription1, because the method name alone
            ' would not distinguish the two overloads.
            Dim results() As Object = Me.Invoke("GetDBDescription1", New Object() {activatedProducts})
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' The Async methods are named after the message name, so they do not clash with the
        ''' parameterless GetDBDescriptionAsync overloads.
        ''' </summary>
        Public Overloads Sub GetDBDescription1Async(ByVal activatedProducts As String)
            Me.GetDBDescription1Async(activatedProducts, Nothing)
        End Sub

        ''' <summary>
        ''' Passes GetDBDescription1 to InvokeAsync for the same reason as the blocking call.
        ''' </summary>
        Public Overloads Sub GetDBDescription1Async(ByVal activatedProducts As String, ByVal userState As Object)
            If (Me.GetDBDescription1OperationCompleted Is Nothing) Then
                Me.GetDBDescription1OperationCompleted = AddressOf Me.OnGetDBDescription1OperationCompleted
            End If
            Me.InvokeAsync("GetDBDescription1", New Object() {activatedProducts}, Me.GetDBDescription1OperationCompleted, userState)
        End Sub

        Private Sub OnGetDBDescription1OperationCompleted(ByVal arg As Object)
            ' Without a subscriber to GetDBDescription1Completed, the reply is dropped.
            If (Not (Me.GetDBDescription1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBDescription1Completed(Me, New GetDBDescription1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The string argument is sent unchanged as one SOAP element. The reply comes back as a
        ''' single string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetDBRecords", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBRecords(ByVal serializedListOfRecords As String) As String
            Dim results() As Object = Me.Invoke("GetDBRecords", New Object() {serializedListOfRecords})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetDBRecordsAsync(ByVal serializedListOfRecords As String)
            Me.GetDBRecordsAsync(serializedListOfRecords, Nothing)
        End Sub

        ''' <summary>
        ''' The argument travels in a one-element array, with the callback created on first use.
        ''' </summary>
        Public Overloads Sub GetDBRecordsAsync(ByVal serializedListOfRecords As String, ByVal userState As Object)
            If (Me.GetDBRecordsOperationCompleted Is Nothing) Then
                Me.GetDBRecordsOperationCompleted = AddressOf Me.OnGetDBRecordsOperationCompleted
            End If
            Me.InvokeAsync("GetDBRecords", New Object() {serializedListOfRecords}, Me.GetDBRecordsOperationCompleted, userState)
        End Sub

        Private Sub OnGetDBRecordsOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to GetDBRecordsCompleted, the reply is dropped.
            If (Not (Me.GetDBRecordsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBRecordsCompleted(Me, New GetDBRecordsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes the same kind of string argument as GetDBRecords, but the reply is base64 and is
        ''' returned as a byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetDBRecordsBytes", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBRecordsBytes(ByVal serializedListOfRecords As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetDBRecordsBytes", New Object() {serializedListOfRecords})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub GetDBRecordsBytesAsync(ByVal serializedListOfRecords As String)
            Me.GetDBRecordsBytesAsync(serializedListOfRecords, Nothing)
        End Sub

        ''' <summary>
        ''' Same pattern as GetDBRecordsAsync, but the reply is decoded into bytes.
        ''' </summary>
        Public Overloads Sub GetDBRecordsBytesAsync(ByVal serializedListOfRecords As String, ByVal userState As Object)
            If (Me.GetDBRecordsBytesOperationCompleted Is Nothing) Then
                Me.GetDBRecordsBytesOperationCompleted = AddressOf Me.OnGetDBRecordsBytesOperationCompleted
            End If
            Me.InvokeAsync("GetDBRecordsBytes", New Object() {serializedListOfRecords}, Me.GetDBRecordsBytesOperationCompleted, userState)
        End Sub

        Private Sub OnGetDBRecordsBytesOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to GetDBRecordsBytesCompleted, the reply is dropped.
            If (Not (Me.GetDBRecordsBytesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBRecordsBytesCompleted(Me, New GetDBRecordsBytesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends one string and returns the base64-decoded byte array from the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetDBRecordBytes", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBRecordBytes(ByVal serializedRecordIdentifier As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetDBRecordBytes", New Object() {serializedRecordIdentifier})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub GetDBRecordBytesAsync(ByVal serializedRecordIdentifier As String)
            Me.GetDBRecordBytesAsync(serializedRecordIdentifier, Nothing)
        End Sub

        ''' <summary>
        ''' The argument travels in a one-element array, with the callback created on first use.
        ''' </summary>
        Public Overloads Sub GetDBRecordBytesAsync(ByVal serializedRecordIdentifier As String, ByVal userState As Object)
            If (Me.GetDBRecordBytesOperationCompleted Is Nothing) Then
                Me.GetDBRecordBytesOperationCompleted = AddressOf Me.OnGetDBRecordBytesOperationCompleted
            End If
            Me.InvokeAsync("GetDBRecordBytes", New Object() {serializedRecordIdentifier}, Me.GetDBRecordBytesOperationCompleted, userState)
        End Sub

        Private Sub OnGetDBRecordBytesOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to GetDBRecordBytesCompleted, the reply is dropped.
            If (Not (Me.GetDBRecordBytesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBRecordBytesCompleted(Me, New GetDBRecordBytesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes no parameters and returns an array of Product values deserialized from the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/RetrieveLabList", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabList() As Product()
            ' The cast to Product() relies on the serializer having built that array type from
            ' this method's declared return type.
            Dim results() As Object = Me.Invoke("RetrieveLabList", New Object(-1) {})
            Return CType(results(0),Product())
        End Function

        Public Overloads Sub RetrieveLabListAsync()
            Me.RetrieveLabListAsync(Nothing)
        End Sub

        ''' <summary>
        ''' The empty argument array matches the zero-parameter blocking call.
        ''' </summary>
        Public Overloads Sub RetrieveLabListAsync(ByVal userState As Object)
            If (Me.RetrieveLabListOperationCompleted Is Nothing) Then
                Me.RetrieveLabListOperationCompleted = AddressOf Me.OnRetrieveLabListOperationCompleted
            End If
            Me.InvokeAsync("RetrieveLabList", New Object(-1) {}, Me.RetrieveLabListOperationCompleted, userState)
        End Sub

        Private Sub OnRetrieveLabListOperationCompleted(ByVal arg As Object)
            ' Without a subscriber to RetrieveLabListCompleted, the reply is dropped.
            If (Not (Me.RetrieveLabListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLabListCompleted(Me, New RetrieveLabListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Forwards to the base class. Cancellation applies to the pending asynchronous call
        ''' started with the same userState, whose Completed event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Returns True only when the host is literally localhost, in any letter case, and the port
        ''' is 1024 or higher. For example, localhost on port 8080 gives True; localhost on the
        ''' default HTTP port 80 gives False; a numeric loopback address gives False, because only
        ''' the host text is compared.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A Nothing URL returns False before any parsing is attempted.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws on a relative or malformed string, so such a URL fails
            ' here instead of returning False.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

End Namespace
