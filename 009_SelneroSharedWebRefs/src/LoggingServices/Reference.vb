' Calls a remote logging SOAP service through the base SoapHttpClientProtocol, with each remote
' operation exposed as a blocking method and an event-based async pair. Blocking methods pass
' their arguments to Invoke and cast element 0 of the returned array to the declared result type.
' Async methods create a SendOrPostCallback on first use, then call InvokeAsync; the callback
' wraps the InvokeCompletedEventArgs into a typed event-args class whose Result property rethrows
' any failure before reading element 0. The shadowed Url and UseDefaultCredentials properties
' share one flag, so default credentials the constructor switched on for a localhost endpoint are
' dropped when the URL moves to a non-local address.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace LoggingServices
    
    ''' <summary>
    ''' Every operation in this proxy uses document/literal wrapped SOAP against this one binding,
    ''' and the endpoint address starts out as the value held in the application settings.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="LoggingSoap", [Namespace]:="http://services.example/StandAloneTestEngineServices/Logging")>  _
    Public Class Logging
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these callback fields stays Nothing until the first async call of its operation,
        ''' then is reused by every later async call of that operation.
        ''' </summary>
        Private logException3OperationCompleted As System.Threading.SendOrPostCallback
        
        Private logException2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private logEEAOperationCompleted As System.Threading.SendOrPostCallback
        
        Private IsLrsActiveOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ProcessLRSOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while the default credentials came from the constructor's localhost check;
        ''' any assignment through the shadowed UseDefaultCredentials sets it True, after which the
        ''' Url setter leaves credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' This goes through the shadowed Url setter, which only touches credentials when the
            ' previous base URL was local and the flag, still at its default False, allows it.
            Me.Url = Global.Selnero.Shared.WebRefs.My.MySettings.Default.Selnero_Shared_WebRefs_LoggingServices_Logging
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' The shadowed setter sets the flag to True as a side effect, so the next line
                ' must come after it to put the flag back to False.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows only applies through a reference typed as this class; code holding a base-class
        ''' reference sets the base Url directly and skips this credential logic.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly instead of the shadowed one, so the flag
                    ' stays False and a later switch back and forth is still handled
                    ' automatically.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment here, even the same value, counts as an explicit choice and stops the Url
        ''' setter from changing credentials afterwards.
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
        
        '''<remarks/>
        Public Event logException3Completed As logException3CompletedEventHandler
        
        '''<remarks/>
        Public Event logException2Completed As logException2CompletedEventHandler
        
        '''<remarks/>
        Public Event logEEACompleted As logEEACompletedEventHandler
        
        '''<remarks/>
        Public Event IsLrsActiveCompleted As IsLrsActiveCompletedEventHandler
        
        '''<remarks/>
        Public Event ProcessLRSCompleted As ProcessLRSCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/StandAloneTestEngineServices/Logging/logException3", RequestNamespace:="http://services.example/StandAloneTestEngineServices/Logging", ResponseNamespace:="http://services.example/StandAloneTestEngineServices/Logging", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logException3(ByVal userName As String, ByVal passWord As String, ByVal SKU As String, ByVal dllVersion As String, ByVal message As String, ByVal stackTrace As String, ByVal guiVersion As String, ByVal userEmail As String) As Integer
            ' Invoke blocks until the response arrives and finds the method to call by the name
            ' string, which must stay equal to this method's name; the array order must match the
            ' parameter order.
            Dim results() As Object = Me.Invoke("logException3", New Object() {userName, passWord, SKU, dllVersion, message, stackTrace, guiVersion, userEmail})
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logException3Async(ByVal userName As String, ByVal passWord As String, ByVal SKU As String, ByVal dllVersion As String, ByVal message As String, ByVal stackTrace As String, ByVal guiVersion As String, ByVal userEmail As String)
            ' With no userState, the completion event reports UserState as Nothing, so handlers
            ' cannot tell overlapping calls of this operation apart.
            Me.logException3Async(userName, passWord, SKU, dllVersion, message, stackTrace, guiVersion, userEmail, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logException3Async(ByVal userName As String, ByVal passWord As String, ByVal SKU As String, ByVal dllVersion As String, ByVal message As String, ByVal stackTrace As String, ByVal guiVersion As String, ByVal userEmail As String, ByVal userState As Object)
            ' The callback is created only once per proxy instance and reused for every later
            ' async call of this operation.
            If (Me.logException3OperationCompleted Is Nothing) Then
                Me.logException3OperationCompleted = AddressOf Me.OnlogException3OperationCompleted
            End If
            ' InvokeAsync returns at once; failures and cancellation are not thrown here but
            ' arrive later through the completion callback.
            Me.InvokeAsync("logException3", New Object() {userName, passWord, SKU, dllVersion, message, stackTrace, guiVersion, userEmail}, Me.logException3OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the async request finishes; if no handler is attached, the result, including
        ''' any error, is silently dropped.
        ''' </summary>
        Private Sub OnlogException3OperationCompleted(ByVal arg As Object)
            ' logException3CompletedEvent is the hidden delegate field Visual Basic creates for
            ' the event; it is Nothing while no handler is subscribed.
            If (Not (Me.logException3CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Error and Cancelled are handed through unchanged, so the event args decide later
                ' whether reading Result throws.
                RaiseEvent logException3Completed(Me, New logException3CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/StandAloneTestEngineServices/Logging/logException2", RequestNamespace:="http://services.example/StandAloneTestEngineServices/Logging", ResponseNamespace:="http://services.example/StandAloneTestEngineServices/Logging", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logException2(ByVal userName As String, ByVal passWord As String, ByVal SKU As String, ByVal dllVersion As String, ByVal message As String, ByVal stackTrace As String, ByVal guiVersion As String) As Integer
            ' Same call shape as logException3 but without the userEmail argument; element 0 is
            ' the service's integer result.
            Dim results() As Object = Me.Invoke("logException2", New Object() {userName, passWord, SKU, dllVersion, message, stackTrace, guiVersion})
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logException2Async(ByVal userName As String, ByVal passWord As String, ByVal SKU As String, ByVal dllVersion As String, ByVal message As String, ByVal stackTrace As String, ByVal guiVersion As String)
            Me.logException2Async(userName, passWord, SKU, dllVersion, message, stackTrace, guiVersion, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logException2Async(ByVal userName As String, ByVal passWord As String, ByVal SKU As String, ByVal dllVersion As String, ByVal message As String, ByVal stackTrace As String, ByVal guiVersion As String, ByVal userState As Object)
            ' The callback is created once and reused, the same as for the other operations.
            If (Me.logException2OperationCompleted Is Nothing) Then
                Me.logException2OperationCompleted = AddressOf Me.OnlogException2OperationCompleted
            End If
            Me.InvokeAsync("logException2", New Object() {userName, passWord, SKU, dllVersion, message, stackTrace, guiVersion}, Me.logException2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises logException2Completed only when a handler is subscribed; otherwise the completed
        ''' result is discarded.
        ''' </summary>
        Private Sub OnlogException2OperationCompleted(ByVal arg As Object)
            If (Not (Me.logException2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent logException2Completed(Me, New logException2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/StandAloneTestEngineServices/Logging/logEEA", RequestNamespace:="http://services.example/StandAloneTestEngineServices/Logging", ResponseNamespace:="http://services.example/StandAloneTestEngineServices/Logging", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function logEEA(ByVal userName As String, ByVal passWord As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal eea() As Byte) As Boolean
            ' The XmlElement attribute on eea sends the byte array as base64 text inside the SOAP
            ' body.
            Dim results() As Object = Me.Invoke("logEEA", New Object() {userName, passWord, eea})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub logEEAAsync(ByVal userName As String, ByVal passWord As String, ByVal eea() As Byte)
            ' Passes Nothing as userState, so the completion args report no state.
            Me.logEEAAsync(userName, passWord, eea, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub logEEAAsync(ByVal userName As String, ByVal passWord As String, ByVal eea() As Byte, ByVal userState As Object)
            ' Created once per instance and then shared by every logEEA async call.
            If (Me.logEEAOperationCompleted Is Nothing) Then
                Me.logEEAOperationCompleted = AddressOf Me.OnlogEEAOperationCompleted
            End If
            Me.InvokeAsync("logEEA", New Object() {userName, passWord, eea}, Me.logEEAOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Converts the base completion args into logEEACompletedEventArgs, whose Result throws if
        ''' the call failed or was cancelled.
        ''' </summary>
        Private Sub OnlogEEAOperationCompleted(ByVal arg As Object)
            If (Not (Me.logEEACompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent logEEACompleted(Me, New logEEACompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/StandAloneTestEngineServices/Logging/IsLrsActive", RequestNamespace:="http://services.example/StandAloneTestEngineServices/Logging", ResponseNamespace:="http://services.example/StandAloneTestEngineServices/Logging", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IsLrsActive() As Boolean
            ' New Object(-1) {} is an empty array, because the upper bound -1 gives zero elements,
            ' so the request carries no parameters.
            Dim results() As Object = Me.Invoke("IsLrsActive", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub IsLrsActiveAsync()
            Me.IsLrsActiveAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub IsLrsActiveAsync(ByVal userState As Object)
            ' Created on the first async call and then reused.
            If (Me.IsLrsActiveOperationCompleted Is Nothing) Then
                Me.IsLrsActiveOperationCompleted = AddressOf Me.OnIsLrsActiveOperationCompleted
            End If
            Me.InvokeAsync("IsLrsActive", New Object(-1) {}, Me.IsLrsActiveOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises IsLrsActiveCompleted only when at least one handler is attached.
        ''' </summary>
        Private Sub OnIsLrsActiveOperationCompleted(ByVal arg As Object)
            If (Not (Me.IsLrsActiveCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IsLrsActiveCompleted(Me, New IsLrsActiveCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.example/StandAloneTestEngineServices/Logging/ProcessLRS", RequestNamespace:="http://services.example/StandAloneTestEngineServices/Logging", ResponseNamespace:="http://services.example/StandAloneTestEngineServices/Logging", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ProcessLRS(ByVal clientCreds As SelneroCredentials, ByVal destination As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal clientBytes() As Byte) As Boolean
            ' clientCreds is sent as an XML element built from its public UserName and Password
            ' properties, and clientBytes is sent as base64 text.
            Dim results() As Object = Me.Invoke("ProcessLRS", New Object() {clientCreds, destination, clientBytes})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ProcessLRSAsync(ByVal clientCreds As SelneroCredentials, ByVal destination As String, ByVal clientBytes() As Byte)
            Me.ProcessLRSAsync(clientCreds, destination, clientBytes, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ProcessLRSAsync(ByVal clientCreds As SelneroCredentials, ByVal destination As String, ByVal clientBytes() As Byte, ByVal userState As Object)
            ' Created on the first async call and then reused, the same as the other operations.
            If (Me.ProcessLRSOperationCompleted Is Nothing) Then
                Me.ProcessLRSOperationCompleted = AddressOf Me.OnProcessLRSOperationCompleted
            End If
            Me.InvokeAsync("ProcessLRS", New Object() {clientCreds, destination, clientBytes}, Me.ProcessLRSOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' The only place ProcessLRSCompleted is raised; with no subscriber the outcome is
        ''' discarded.
        ''' </summary>
        Private Sub OnProcessLRSOperationCompleted(ByVal arg As Object)
            If (Not (Me.ProcessLRSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ProcessLRSCompleted(Me, New ProcessLRSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base class, which matches the pending operation by the userState
            ' given when it started; a cancelled call still completes, with Cancelled set to True.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as a local endpoint: only a host spelled "localhost" in any
        ''' letter case with a port of 1024 or above qualifies.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing or the empty string counts as not local, so a missing setting never switches
            ' on default credentials.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri throws on a relative or badly formed string, so a bad URL setting makes the
            ' constructor or the Url setter fail here.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.6.1087.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/Logging"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SelneroCredentials
        
        ''' <summary>
        ''' Plain backing fields; the XML serializer reads and writes them through the public
        ''' properties below.
        ''' </summary>
        Private userNameField As String
        
        Private passwordField As String
        
        '''<remarks/>
        Public Property UserName() As String
            Get
                Return Me.userNameField
            End Get
            Set
                Me.userNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Password() As String
            Get
                Return Me.passwordField
            End Get
            Set
                Me.passwordField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logException3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The array from InvokeCompletedEventArgs; element 0 holds the operation's return value
        ''' when the call succeeded.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, namely the proxy's completion handler, builds
        ''' these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' RaiseExceptionIfNecessary throws if Error is set (wrapped in a
                ' TargetInvocationException) or if Cancelled is True, so results is read only
                ' after a successful call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logException2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the response values for a logException2 call; element 0 is its integer result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws first on failure or cancellation, because results may hold no valid value
                ' then.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class logEEACompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the response values for a logEEA call; element 0 is its Boolean result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Guards the read below, so handlers should check Error or Cancelled first if they
                ' want to avoid the exception.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class IsLrsActiveCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the response values for an IsLrsActive call; element 0 is its Boolean result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Rethrows the stored failure or reports cancellation before results is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1087.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ProcessLRSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the response values for a ProcessLRS call; element 0 is its Boolean result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Rethrows the stored failure or reports cancellation before results is read, the
                ' same as the other event-args classes.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
End Namespace
