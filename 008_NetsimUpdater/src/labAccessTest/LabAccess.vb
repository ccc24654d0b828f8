' Wraps a remote SOAP web service so the rest of the program can list e-commerce SKUs, lab packs
' and labs, download a lab pack and its hash, and fetch database descriptions and records. Each
' remote operation is offered in three forms: a blocking function that calls Invoke and casts the
' first result, a pair of Async overloads that start InvokeAsync with a callback created on first
' use, and a private handler that turns the callback argument into a typed Completed event. The
' endpoint is read from application settings when the object is constructed. The Url and
' UseDefaultCredentials properties share a flag that decides whether moving away from a localhost
' endpoint also turns the current user's default credentials off. Async calls report only through
' events, so a caller must subscribe before starting a call in order to see its result.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace labAccessTest

    ''' <summary>
    ''' The binding name ties every SOAP method below to the LabAccessSoap binding of the service.
    ''' DebuggerStepThrough makes the debugger step over this code. DesignerCategory "code" makes
    ''' Visual Studio open the class as code rather than in a designer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="LabAccessSoap", [Namespace]:="http://services.netsim.example/netsim9services/")>  _
    Public Class LabAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' There is one callback field per remote operation, eleven in all. Each field stays
        ''' Nothing until the first Async call of its operation creates the delegate, and that
        ''' delegate is then reused for every later call of the same operation.
        ''' </summary>
        Private RetrieveEcommerceSkusOperationCompleted As System.Threading.SendOrPostCallback

        Private RetrieveLabPacksOperationCompleted As System.Threading.SendOrPostCallback

        Private RetrieveLabPackListOperationCompleted As System.Threading.SendOrPostCallback

        Private RetrieveLabPackOperationCompleted As System.Threading.SendOrPostCallback

        Private GetLabPackHashOperationCompleted As System.Threading.SendOrPostCallback

        Private GetDBDescriptionOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' This field serves the overload of GetDBDescription that takes activatedProducts, which
        ''' has its own message name and therefore its own callback.
        ''' </summary>
        Private GetDBDescription1OperationCompleted As System.Threading.SendOrPostCallback

        Private GetDBRecordsOperationCompleted As System.Threading.SendOrPostCallback

        Private GetDBRecordsBytesOperationCompleted As System.Threading.SendOrPostCallback

        Private GetDBRecordBytesOperationCompleted As System.Threading.SendOrPostCallback

        Private RetrieveLabListOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' This flag is True once a caller has set UseDefaultCredentials, or when the constructor
        ''' found a URL that is not local. While it is False, the Url setter may switch default
        ''' credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' The order of steps matters: the URL comes first so that it can be classified, and the
        ''' credential flag is set last so that nothing afterwards overwrites it.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Assigning through Me runs the shadowing Url setter below. The flag still holds its
            ' initial False here, so the setter changes credentials only if the base class already
            ' held a local URL.
            Me.Url = My.MySettings.Default.Updates_Core_labAccessTest_LabAccess
            ' For example, a setting whose host is localhost and whose port is 8080 takes the
            ' first branch. A setting with localhost on port 80, or with any other host, takes the
            ' Else branch.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This assignment goes through the shadowing setter, which sets the flag to True,
                ' so the next line must follow it to put the flag back to False. Swapping the two
                ' lines would leave the flag True and stop the Url setter from ever dropping these
                ' credentials.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A URL that is not local is treated as if the credentials had been chosen
                ' explicitly, so later Url changes never touch UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        ''' <summary>
        ''' Shadows the base Url so that a change of endpoint can also adjust credentials. The
        ''' getter simply returns the base value.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The old URL must be tested before it is overwritten below. Example: the object
                ' is constructed on localhost port 8080 (default credentials on, flag False), then
                ' Url is set to a remote host; all three tests hold, so the credentials are
                ' switched off. A value that is not an absolute URI makes the System.Uri
                ' constructor throw here, before anything is assigned.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' The base property is set directly, so the flag stays False and a later move
                    ' back to a remote URL is still handled.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows the base property only to record that the caller made a choice.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Once this flag is True, the Url setter no longer overrides the value the caller
                ' chose.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Each Completed event is raised by the matching private handler after an Async call
        ''' finishes, whether it succeeded, failed or was cancelled. Its arguments carry the error,
        ''' the cancelled flag and the caller's userState along with the results.
        ''' </summary>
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
        ''' The document/literal wrapped style sends the parameters as children of a request element
        ''' named after the operation, inside the service namespace. The first argument is the
        ''' SOAPAction header value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/RetrieveEcommerceSkus", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveEcommerceSkus() As String()
            ' Invoke takes this method's own name so that the base class can find the SOAP
            ' attributes above. New Object(-1) {} has upper bound -1, so it is an empty array,
            ' meaning no parameters. The first element of the returned array is the deserialized
            ' return value. A SOAP fault is thrown as SoapException and a transport failure as
            ' WebException.
            Dim results() As Object = Me.Invoke("RetrieveEcommerceSkus", New Object(-1) {})
            Return CType(results(0),String())
        End Function

        ''' <summary>
        ''' Passes Nothing as userState, so the completion event cannot tell this call apart from
        ''' other calls started the same way.
        ''' </summary>
        Public Overloads Sub RetrieveEcommerceSkusAsync()
            Me.RetrieveEcommerceSkusAsync(Nothing)
        End Sub

        Public Overloads Sub RetrieveEcommerceSkusAsync(ByVal userState As Object)
            If (Me.RetrieveEcommerceSkusOperationCompleted Is Nothing) Then
                Me.RetrieveEcommerceSkusOperationCompleted = AddressOf Me.OnRetrieveEcommerceSkusOperationCompleted
            End If
            ' InvokeAsync returns at once. The delegate is called later with
            ' InvokeCompletedEventArgs, posted through SendOrPostCallback to the synchronization
            ' context in which the call started.
            Me.InvokeAsync("RetrieveEcommerceSkus", New Object(-1) {}, Me.RetrieveEcommerceSkusOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs when an Async call of RetrieveEcommerceSkus finishes. If nobody has subscribed, the
        ''' outcome, including any error, is dropped without notice.
        ''' </summary>
        Private Sub OnRetrieveEcommerceSkusOperationCompleted(ByVal arg As Object)
            ' RetrieveEcommerceSkusCompletedEvent is the hidden delegate field that Visual Basic
            ' declares for the event. It is Nothing while there are no handlers.
            If (Not (Me.RetrieveEcommerceSkusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Errors are not thrown on this path. They reach the handler in invokeArgs.Error,
                ' together with the cancelled flag and the caller's userState.
                RaiseEvent RetrieveEcommerceSkusCompleted(Me, New RetrieveEcommerceSkusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends one sku string and receives a string array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/RetrieveLabPacks", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabPacks(ByVal sku As String) As String()
            ' Values in the parameter array must keep the declared parameter order, because they
            ' are serialized in that position.
            Dim results() As Object = Me.Invoke("RetrieveLabPacks", New Object() {sku})
            Return CType(results(0),String())
        End Function

        Public Overloads Sub RetrieveLabPacksAsync(ByVal sku As String)
            Me.RetrieveLabPacksAsync(sku, Nothing)
        End Sub

        Public Overloads Sub RetrieveLabPacksAsync(ByVal sku As String, ByVal userState As Object)
            If (Me.RetrieveLabPacksOperationCompleted Is Nothing) Then
                Me.RetrieveLabPacksOperationCompleted = AddressOf Me.OnRetrieveLabPacksOperationCompleted
            End If
            Me.InvokeAsync("RetrieveLabPacks", New Object() {sku}, Me.RetrieveLabPacksOperationCompleted, userState)
        End Sub

        Private Sub OnRetrieveLabPacksOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveLabPacksCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLabPacksCompleted(Me, New RetrieveLabPacksCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' The method is named RetrieveLabPackList in .NET but uses the RetrieveLabPacks2 operation
        ''' on the wire. The request and response element names and the XmlArray result name map it
        ''' onto that operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/RetrieveLabPacks2", RequestElementName:="RetrieveLabPacks2", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseElementName:="RetrieveLabPacks2Response", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabPackList(ByVal EcommerceSKU As String) As <System.Xml.Serialization.XmlArrayAttribute("RetrieveLabPacks2Result")> String()
            ' The name passed to Invoke is the .NET name, not the wire name; the base class reads
            ' the attributes above to build the RetrieveLabPacks2 request.
            Dim results() As Object = Me.Invoke("RetrieveLabPackList", New Object() {EcommerceSKU})
            Return CType(results(0),String())
        End Function

        Public Overloads Sub RetrieveLabPackListAsync(ByVal EcommerceSKU As String)
            Me.RetrieveLabPackListAsync(EcommerceSKU, Nothing)
        End Sub

        Public Overloads Sub RetrieveLabPackListAsync(ByVal EcommerceSKU As String, ByVal userState As Object)
            If (Me.RetrieveLabPackListOperationCompleted Is Nothing) Then
                Me.RetrieveLabPackListOperationCompleted = AddressOf Me.OnRetrieveLabPackListOperationCompleted
            End If
            ' The async path uses the same .NET name, so it reaches the same RetrieveLabPacks2
            ' operation as the blocking call.
            Me.InvokeAsync("RetrieveLabPackList", New Object() {EcommerceSKU}, Me.RetrieveLabPackListOperationCompleted, userState)
        End Sub

        Private Sub OnRetrieveLabPackListOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveLabPackListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLabPackListCompleted(Me, New RetrieveLabPackListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends five values in order. The uniqueKey bytes travel as base64 text, and the returned
        ''' base64 text is decoded back into a byte array. userName and password are placed in the
        ''' SOAP body as given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/RetrieveLabPack", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabPack(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal uniqueKey() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The array order must match the five declared parameters, with uniqueKey last.
            Dim results() As Object = Me.Invoke("RetrieveLabPack", New Object() {labPackSku, userName, password, sku, uniqueKey})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub RetrieveLabPackAsync(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte)
            Me.RetrieveLabPackAsync(labPackSku, userName, password, sku, uniqueKey, Nothing)
        End Sub

        ''' <summary>
        ''' The lab pack bytes arrive only through RetrieveLabPackCompleted. The caller's userState
        ''' is passed along so it can be matched with this request.
        ''' </summary>
        Public Overloads Sub RetrieveLabPackAsync(ByVal labPackSku As String, ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal uniqueKey() As Byte, ByVal userState As Object)
            If (Me.RetrieveLabPackOperationCompleted Is Nothing) Then
                Me.RetrieveLabPackOperationCompleted = AddressOf Me.OnRetrieveLabPackOperationCompleted
            End If
            Me.InvokeAsync("RetrieveLabPack", New Object() {labPackSku, userName, password, sku, uniqueKey}, Me.RetrieveLabPackOperationCompleted, userState)
        End Sub

        Private Sub OnRetrieveLabPackOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveLabPackCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLabPackCompleted(Me, New RetrieveLabPackCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends a lab SKU and returns the hash bytes, which are decoded from base64 in the
        ''' response.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/GetLabPackHash", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLabPackHash(ByVal labSku As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetLabPackHash", New Object() {labSku})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub GetLabPackHashAsync(ByVal labSku As String)
            Me.GetLabPackHashAsync(labSku, Nothing)
        End Sub

        Public Overloads Sub GetLabPackHashAsync(ByVal labSku As String, ByVal userState As Object)
            If (Me.GetLabPackHashOperationCompleted Is Nothing) Then
                Me.GetLabPackHashOperationCompleted = AddressOf Me.OnGetLabPackHashOperationCompleted
            End If
            ' The hash can arrive in a different order from other pending async calls, so
            ' userState is the way to pair results with requests.
            Me.InvokeAsync("GetLabPackHash", New Object() {labSku}, Me.GetLabPackHashOperationCompleted, userState)
        End Sub

        Private Sub OnGetLabPackHashOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetLabPackHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetLabPackHashCompleted(Me, New GetLabPackHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Parameterless form, which returns one string. It shares its .NET name with the overload
        ''' below but not its message name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/GetDBDescription", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBDescription() As String
            Dim results() As Object = Me.Invoke("GetDBDescription", New Object(-1) {})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetDBDescriptionAsync()
            Me.GetDBDescriptionAsync(Nothing)
        End Sub

        Public Overloads Sub GetDBDescriptionAsync(ByVal userState As Object)
            If (Me.GetDBDescriptionOperationCompleted Is Nothing) Then
                Me.GetDBDescriptionOperationCompleted = AddressOf Me.OnGetDBDescriptionOperationCompleted
            End If
            Me.InvokeAsync("GetDBDescription", New Object(-1) {}, Me.GetDBDescriptionOperationCompleted, userState)
        End Sub

        Private Sub OnGetDBDescriptionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDBDescriptionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBDescriptionCompleted(Me, New GetDBDescriptionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' MessageName GetDBDescription1 separates this overload from the parameterless one, while
        ''' the request and response element names map it to the GetDBDescription_2 operation on the
        ''' wire.
        ''' </summary>
        <System.Web.Services.WebMethodAttribute(MessageName:="GetDBDescription1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/GetDBDescription_2", RequestElementName:="GetDBDescription_2", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseElementName:="GetDBDescription_2Response", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBDescription(ByVal activatedProducts As String) As <System.Xml.Serialization.XmlElementAttribute("GetDBDescription_2Result")> String
            ' Invoke is given the message name GetDBDescription1. Passing GetDBDescription would
            ' resolve to the parameterless method.
            Dim results() As Object = Me.Invoke("GetDBDescription1", New Object() {activatedProducts})
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' The async members, callback field and event use the suffix 1, matching the message name,
        ''' so they do not clash with those of the parameterless form.
        ''' </summary>
        Public Overloads Sub GetDBDescription1Async(ByVal activatedProducts As String)
            Me.GetDBDescription1Async(activatedProducts, Nothing)
        End Sub

        Public Overloads Sub GetDBDescription1Async(ByVal activatedProducts As String, ByVal userState As Object)
            If (Me.GetDBDescription1OperationCompleted Is Nothing) Then
                Me.GetDBDescription1OperationCompleted = AddressOf Me.OnGetDBDescription1OperationCompleted
            End If
            Me.InvokeAsync("GetDBDescription1", New Object() {activatedProducts}, Me.GetDBDescription1OperationCompleted, userState)
        End Sub

        Private Sub OnGetDBDescription1OperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDBDescription1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBDescription1Completed(Me, New GetDBDescription1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends a serialized list of records as a string and returns the records as a string. Any
        ''' parsing of either string happens outside this class.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/GetDBRecords", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBRecords(ByVal serializedListOfRecords As String) As String
            Dim results() As Object = Me.Invoke("GetDBRecords", New Object() {serializedListOfRecords})
            Return CType(results(0),String)
        End Function

        Public Overloads Sub GetDBRecordsAsync(ByVal serializedListOfRecords As String)
            Me.GetDBRecordsAsync(serializedListOfRecords, Nothing)
        End Sub

        Public Overloads Sub GetDBRecordsAsync(ByVal serializedListOfRecords As String, ByVal userState As Object)
            If (Me.GetDBRecordsOperationCompleted Is Nothing) Then
                Me.GetDBRecordsOperationCompleted = AddressOf Me.OnGetDBRecordsOperationCompleted
            End If
            Me.InvokeAsync("GetDBRecords", New Object() {serializedListOfRecords}, Me.GetDBRecordsOperationCompleted, userState)
        End Sub

        Private Sub OnGetDBRecordsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDBRecordsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBRecordsCompleted(Me, New GetDBRecordsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes the same input as GetDBRecords but returns the records as bytes, decoded from
        ''' base64.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/GetDBRecordsBytes", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBRecordsBytes(ByVal serializedListOfRecords As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetDBRecordsBytes", New Object() {serializedListOfRecords})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub GetDBRecordsBytesAsync(ByVal serializedListOfRecords As String)
            Me.GetDBRecordsBytesAsync(serializedListOfRecords, Nothing)
        End Sub

        Public Overloads Sub GetDBRecordsBytesAsync(ByVal serializedListOfRecords As String, ByVal userState As Object)
            If (Me.GetDBRecordsBytesOperationCompleted Is Nothing) Then
                Me.GetDBRecordsBytesOperationCompleted = AddressOf Me.OnGetDBRecordsBytesOperationCompleted
            End If
            Me.InvokeAsync("GetDBRecordsBytes", New Object() {serializedListOfRecords}, Me.GetDBRecordsBytesOperationCompleted, userState)
        End Sub

        Private Sub OnGetDBRecordsBytesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDBRecordsBytesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBRecordsBytesCompleted(Me, New GetDBRecordsBytesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes a single serialized record identifier and returns that record's bytes, decoded
        ''' from base64.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/GetDBRecordBytes", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetDBRecordBytes(ByVal serializedRecordIdentifier As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetDBRecordBytes", New Object() {serializedRecordIdentifier})
            Return CType(results(0),Byte())
        End Function

        Public Overloads Sub GetDBRecordBytesAsync(ByVal serializedRecordIdentifier As String)
            Me.GetDBRecordBytesAsync(serializedRecordIdentifier, Nothing)
        End Sub

        Public Overloads Sub GetDBRecordBytesAsync(ByVal serializedRecordIdentifier As String, ByVal userState As Object)
            If (Me.GetDBRecordBytesOperationCompleted Is Nothing) Then
                Me.GetDBRecordBytesOperationCompleted = AddressOf Me.OnGetDBRecordBytesOperationCompleted
            End If
            Me.InvokeAsync("GetDBRecordBytes", New Object() {serializedRecordIdentifier}, Me.GetDBRecordBytesOperationCompleted, userState)
        End Sub

        Private Sub OnGetDBRecordBytesOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetDBRecordBytesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetDBRecordBytesCompleted(Me, New GetDBRecordBytesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Returns the list of labs deserialized into an array of Product.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.netsim.example/netsim9services/RetrieveLabList", RequestNamespace:="http://services.netsim.example/netsim9services/", ResponseNamespace:="http://services.netsim.example/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveLabList() As Product()
            Dim results() As Object = Me.Invoke("RetrieveLabList", New Object(-1) {})
            ' The first result is cast straight to Product(), so the XML serializer must already
            ' have built that type from the response.
            Return CType(results(0),Product())
        End Function

        Public Overloads Sub RetrieveLabListAsync()
            Me.RetrieveLabListAsync(Nothing)
        End Sub

        Public Overloads Sub RetrieveLabListAsync(ByVal userState As Object)
            If (Me.RetrieveLabListOperationCompleted Is Nothing) Then
                Me.RetrieveLabListOperationCompleted = AddressOf Me.OnRetrieveLabListOperationCompleted
            End If
            Me.InvokeAsync("RetrieveLabList", New Object(-1) {}, Me.RetrieveLabListOperationCompleted, userState)
        End Sub

        Private Sub OnRetrieveLabListOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveLabListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RetrieveLabListCompleted(Me, New RetrieveLabListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Cancels the pending async call that was started with this userState, and forwards the
        ''' request to the base class. The matching Completed event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Decides whether a URL counts as local, which is the case only for the host localhost, in
        ''' any letter case, on port 1024 or higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' The Is test compares references, so it matches Nothing and the shared String.Empty
            ' instance before parsing starts.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A string that is not an absolute URI makes the System.Uri constructor throw here.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

End Namespace
