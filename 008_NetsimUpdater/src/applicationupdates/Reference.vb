' Implements a SOAP client for an update service. For each remote operation there is a blocking
' call: it sends the arguments through Invoke and casts element 0 of the reply. There is also an
' asynchronous pair that sends the same arguments through InvokeAsync. When an async call
' completes, the base class calls a cached per-operation callback, which wraps the raw results in
' a typed event-args class and raises the matching Completed event; reading Result on those args
' rethrows any error or cancellation. The endpoint URL comes from application settings, and the
' shadowed Url and UseDefaultCredentials properties share one flag that records whether default
' credentials were switched on automatically for a localhost endpoint and may be switched off
' again when the URL moves elsewhere.
Option Strict On
Option Explicit On


Namespace applicationupdates
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ApplicationUpdatesSoap", [Namespace]:="http://services.selnero.com/netsim9services/")>  _
    Partial Public Class ApplicationUpdates
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these five callback fields holds the delegate passed to InvokeAsync for one
        ''' operation; it is created on the first async call of that operation and reused on every
        ''' later one.
        ''' </summary>
        Private GetUpdateManifestOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateUpdateManifestOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateUpdateManifest1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private RequireNewInstallerOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CreateLocalizedManifestOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once a caller has assigned UseDefaultCredentials through the property, or when the
        ''' configured URL was not local; False only while the constructor has turned credentials on
        ''' automatically, which is the one case the Url setter will undo.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url runs the shadowed setter, but MyBase.Url is still unset at
            ' this point, so the local check on the old value returns False and credentials are
            ' left alone.
            Me.Url = My.MySettings.Default.Updates_Core_applicationupdates_ApplicationUpdates
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' The property setter marks the flag True, so the next line has to reset it
                ' afterwards; swapping the two lines would make the automatic choice look explicit
                ' and stop the Url setter from ever clearing it.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A non-local endpoint counts as explicitly configured, so later URL changes never
                ' alter UseDefaultCredentials on their own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' The base property is used so the flag stays False; going through
                    ' Me.UseDefaultCredentials would mark the change as explicit.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new URL is stored only after the check, because the check compares the old
                ' value with the incoming one.
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any outside assignment, even of the current value, pins the setting so the Url
                ' setter no longer overrides it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event GetUpdateManifestCompleted As GetUpdateManifestCompletedEventHandler
        
        '''<remarks/>
        Public Event CreateUpdateManifestCompleted As CreateUpdateManifestCompletedEventHandler
        
        '''<remarks/>
        Public Event CreateUpdateManifest1Completed As CreateUpdateManifest1CompletedEventHandler
        
        '''<remarks/>
        Public Event RequireNewInstallerCompleted As RequireNewInstallerCompletedEventHandler
        
        '''<remarks/>
        Public Event CreateLocalizedManifestCompleted As CreateLocalizedManifestCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/GetUpdateManifest", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetUpdateManifest(ByVal betaDistrib As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Invoke serialises the argument array in the order shown, matching the wrapped
            ' request element, and returns the response values; element 0 is the operation's
            ' return value, a byte array carried as base64 in the SOAP body.
            Dim results() As Object = Me.Invoke("GetUpdateManifest", New Object() {betaDistrib})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub GetUpdateManifestAsync(ByVal betaDistrib As Boolean)
            ' Forwards with no user state, so the Completed event reports UserState as Nothing.
            Me.GetUpdateManifestAsync(betaDistrib, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub GetUpdateManifestAsync(ByVal betaDistrib As Boolean, ByVal userState As Object)
            If (Me.GetUpdateManifestOperationCompleted Is Nothing) Then
                Me.GetUpdateManifestOperationCompleted = AddressOf Me.OnGetUpdateManifestOperationCompleted
            End If
            ' InvokeAsync returns at once; when the response, a fault or a cancellation arrives,
            ' the cached callback receives an InvokeCompletedEventArgs carrying the results,
            ' error, cancelled flag and the userState given here.
            Me.InvokeAsync("GetUpdateManifest", New Object() {betaDistrib}, Me.GetUpdateManifestOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetUpdateManifestOperationCompleted(ByVal arg As Object)
            ' GetUpdateManifestCompletedEvent is the event's hidden backing field; with no
            ' subscribers the outcome is dropped and nothing is raised.
            If (Not (Me.GetUpdateManifestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are copied into the typed args, so a
                ' handler reads Result as a byte array instead of casting an object array.
                RaiseEvent GetUpdateManifestCompleted(Me, New GetUpdateManifestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/CreateUpdateManifest", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateUpdateManifest(ByVal userName As String, ByVal Password As String, ByVal betaDistrib As Boolean, ByVal OverwriteExistingManifest As Boolean, ByVal manifestOptions As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Same pattern as GetUpdateManifest: five arguments in declared order go out, and
            ' element 0 of the response holds the returned bytes.
            Dim results() As Object = Me.Invoke("CreateUpdateManifest", New Object() {userName, Password, betaDistrib, OverwriteExistingManifest, manifestOptions})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub CreateUpdateManifestAsync(ByVal userName As String, ByVal Password As String, ByVal betaDistrib As Boolean, ByVal OverwriteExistingManifest As Boolean, ByVal manifestOptions As String)
            Me.CreateUpdateManifestAsync(userName, Password, betaDistrib, OverwriteExistingManifest, manifestOptions, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CreateUpdateManifestAsync(ByVal userName As String, ByVal Password As String, ByVal betaDistrib As Boolean, ByVal OverwriteExistingManifest As Boolean, ByVal manifestOptions As String, ByVal userState As Object)
            If (Me.CreateUpdateManifestOperationCompleted Is Nothing) Then
                Me.CreateUpdateManifestOperationCompleted = AddressOf Me.OnCreateUpdateManifestOperationCompleted
            End If
            Me.InvokeAsync("CreateUpdateManifest", New Object() {userName, Password, betaDistrib, OverwriteExistingManifest, manifestOptions}, Me.CreateUpdateManifestOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateUpdateManifestOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateUpdateManifestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers of CreateUpdateManifestCompleted receive only replies to the
                ' five-argument form; the six-argument overload reports through its own event.
                RaiseEvent CreateUpdateManifestCompleted(Me, New CreateUpdateManifestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.WebMethodAttribute(MessageName:="CreateUpdateManifest1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/CreateUpdateManifest_2", RequestElementName:="CreateUpdateManifest_2", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseElementName:="CreateUpdateManifest_2Response", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateUpdateManifest(ByVal userName As String, ByVal Password As String, ByVal betaDistrib As Boolean, ByVal OverwriteExistingManifest As Boolean, ByVal manifestOptions As String, ByVal OnlyCriticalFiles As Boolean) As <System.Xml.Serialization.XmlElementAttribute("CreateUpdateManifest_2Result", DataType:="base64Binary")> Byte()
            ' This overload is told apart on the wire by its MessageName, so the name passed to
            ' Invoke must stay "CreateUpdateManifest1" to match the attribute above, while the
            ' SOAP action and request element use CreateUpdateManifest_2; renaming either side
            ' breaks the call.
            Dim results() As Object = Me.Invoke("CreateUpdateManifest1", New Object() {userName, Password, betaDistrib, OverwriteExistingManifest, manifestOptions, OnlyCriticalFiles})
            Return CType(results(0),Byte())
        End Function
        
        '''<remarks/>
        Public Overloads Sub CreateUpdateManifest1Async(ByVal userName As String, ByVal Password As String, ByVal betaDistrib As Boolean, ByVal OverwriteExistingManifest As Boolean, ByVal manifestOptions As String, ByVal OnlyCriticalFiles As Boolean)
            Me.CreateUpdateManifest1Async(userName, Password, betaDistrib, OverwriteExistingManifest, manifestOptions, OnlyCriticalFiles, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CreateUpdateManifest1Async(ByVal userName As String, ByVal Password As String, ByVal betaDistrib As Boolean, ByVal OverwriteExistingManifest As Boolean, ByVal manifestOptions As String, ByVal OnlyCriticalFiles As Boolean, ByVal userState As Object)
            If (Me.CreateUpdateManifest1OperationCompleted Is Nothing) Then
                Me.CreateUpdateManifest1OperationCompleted = AddressOf Me.OnCreateUpdateManifest1OperationCompleted
            End If
            ' The async variant sends the same six arguments under the same message name, and its
            ' results arrive through CreateUpdateManifest1Completed, not
            ' CreateUpdateManifestCompleted.
            Me.InvokeAsync("CreateUpdateManifest1", New Object() {userName, Password, betaDistrib, OverwriteExistingManifest, manifestOptions, OnlyCriticalFiles}, Me.CreateUpdateManifest1OperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateUpdateManifest1OperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateUpdateManifest1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateUpdateManifest1Completed(Me, New CreateUpdateManifest1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/RequireNewInstaller", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RequireNewInstaller(ByVal clientInstallerVersion As Long) As Boolean
            ' The Long version is sent as is and element 0 is cast to Boolean; a False reply is a
            ' normal result, while SOAP faults surface as exceptions thrown from Invoke.
            Dim results() As Object = Me.Invoke("RequireNewInstaller", New Object() {clientInstallerVersion})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub RequireNewInstallerAsync(ByVal clientInstallerVersion As Long)
            Me.RequireNewInstallerAsync(clientInstallerVersion, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RequireNewInstallerAsync(ByVal clientInstallerVersion As Long, ByVal userState As Object)
            If (Me.RequireNewInstallerOperationCompleted Is Nothing) Then
                Me.RequireNewInstallerOperationCompleted = AddressOf Me.OnRequireNewInstallerOperationCompleted
            End If
            Me.InvokeAsync("RequireNewInstaller", New Object() {clientInstallerVersion}, Me.RequireNewInstallerOperationCompleted, userState)
        End Sub
        
        Private Sub OnRequireNewInstallerOperationCompleted(ByVal arg As Object)
            If (Not (Me.RequireNewInstallerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RequireNewInstallerCompleted(Me, New RequireNewInstallerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/netsim9services/CreateLocalizedManifest", RequestNamespace:="http://services.selnero.com/netsim9services/", ResponseNamespace:="http://services.selnero.com/netsim9services/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateLocalizedManifest(ByVal filesToUpdate As String, ByVal authParameter As String) As Boolean
            ' Two strings go out in this order and the Boolean reply is element 0.
            Dim results() As Object = Me.Invoke("CreateLocalizedManifest", New Object() {filesToUpdate, authParameter})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub CreateLocalizedManifestAsync(ByVal filesToUpdate As String, ByVal authParameter As String)
            Me.CreateLocalizedManifestAsync(filesToUpdate, authParameter, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CreateLocalizedManifestAsync(ByVal filesToUpdate As String, ByVal authParameter As String, ByVal userState As Object)
            If (Me.CreateLocalizedManifestOperationCompleted Is Nothing) Then
                Me.CreateLocalizedManifestOperationCompleted = AddressOf Me.OnCreateLocalizedManifestOperationCompleted
            End If
            Me.InvokeAsync("CreateLocalizedManifest", New Object() {filesToUpdate, authParameter}, Me.CreateLocalizedManifestOperationCompleted, userState)
        End Sub
        
        Private Sub OnCreateLocalizedManifestOperationCompleted(ByVal arg As Object)
            If (Not (Me.CreateLocalizedManifestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CreateLocalizedManifestCompleted(Me, New CreateLocalizedManifestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards to the base, which cancels the pending async call started with the same
            ' userState; that call's Completed event then reports Cancelled.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                ' An unset URL counts as not local, which the constructor relies on while
                ' MyBase.Url is still empty.
                Return false
            End If
            ' A string that is not an absolute URI makes the Uri constructor throw, and the
            ' exception reaches whoever assigned Url.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetUpdateManifestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw response array taken from InvokeCompletedEventArgs; only element 0 is
        ''' read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Get
                ' RaiseExceptionIfNecessary throws when the call failed (wrapping Error in a
                ' TargetInvocationException) or was cancelled (InvalidOperationException), so a
                ' value is returned only for a call that completed normally.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CreateUpdateManifestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' Element 0 is cast to a byte array only after the error and cancel check has
                ' passed.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CreateUpdateManifest1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As <System.Xml.Serialization.XmlElementAttribute("CreateUpdateManifest_2Result", DataType:="base64Binary")> Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' The element name CreateUpdateManifest_2Result mirrors the response element of
                ' the six-argument operation.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class RequireNewInstallerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' After the check, element 0 is unboxed to Boolean; reading Result after a failed
                ' call throws instead of yielding False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class CreateLocalizedManifestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Same check-then-unbox rule as the other Boolean result.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
End Namespace
