' Wraps a remote SOAP service in a client object. Each remote operation gets a blocking method
' that sends its arguments through Invoke and casts the first returned value, plus a pair of Async
' overloads that queue the same request through InvokeAsync. Asynchronous completions come back
' through one private callback per operation. That callback is cached in a SendOrPostCallback
' field on first use and turns the InvokeCompletedEventArgs into the operation's own Completed
' event. The endpoint is read from application settings at construction. The shadowed Url and
' UseDefaultCredentials properties share a private flag, so default credentials switch on for a
' local endpoint and off again when the address moves elsewhere.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace FileAccessServices

    ''' <summary>
    ''' The binding attribute places every SoapDocumentMethod below in one named binding. XmlInclude
    ''' registers Question arrays with the XmlSerializer, so that type can be written and read where
    ''' the schema expects a more general type, even though no method signature names it.
    ''' DebuggerStepThrough makes the debugger step over these members rather than into them. The
    ''' designer category makes design tools open the class as code rather than in a visual
    ''' designer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="FileAccessSoap", [Namespace]:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Question()))>  _
    Public Class FileAccess
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each SendOrPostCallback field holds the delegate handed to InvokeAsync for one
        ''' operation. It stays Nothing until the first Async call of that operation creates it, and
        ''' that same delegate is then reused for every later call; nothing resets it. Each
        ''' operation reads and writes only its own field, so changing one does not affect the
        ''' others.
        ''' </summary>
        Private getLastModifiedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getLastModifiedByInventoryIDOperationCompleted As System.Threading.SendOrPostCallback
        
        Private isQuestionLiveOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getQuestionCountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getQuestionCountByInventoryIDOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getExamBreakdownOperationCompleted As System.Threading.SendOrPostCallback
        
        Private isUpdateAvailableOperationCompleted As System.Threading.SendOrPostCallback
        
        Private findMissingDiagramsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private findMissingExhibitsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getAuthorsTestOperationCompleted As System.Threading.SendOrPostCallback
        
        Private retrieveCompressedTestOperationCompleted As System.Threading.SendOrPostCallback
        
        Private retrieveCompressedTestLoggableOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RetrieveExamOperationCompleted As System.Threading.SendOrPostCallback
        
        Private updateCompressedTestOperationCompleted As System.Threading.SendOrPostCallback
        
        Private updateCompressedTestLoggableOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateExamOperationCompleted As System.Threading.SendOrPostCallback
        
        Private retrieveSupportFilesOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Belongs to the second retrieveSupportFiles overload, whose message name is
        ''' retrieveSupportFiles1. The suffix keeps this field, its event and its Async methods
        ''' apart from those of the first overload, which shares the Visual Basic method name.
        ''' </summary>
        Private retrieveSupportFiles1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private getTestInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetExamChangeLogsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getApplicationFileUpdateByHashOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getApplicationFileUpdateByHashLoggableOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getPlatformUpdateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getPlatformUpdateLoggableOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getApplicationUpdatePackageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getNetsimx7ApplicationUpdatePackageOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getApplicationFileUpdateOperationCompleted As System.Threading.SendOrPostCallback
        
        Private retrieveTestOperationCompleted As System.Threading.SendOrPostCallback
        
        Private retrieveTestLoggableOperationCompleted As System.Threading.SendOrPostCallback
        
        Private updateTestOperationCompleted As System.Threading.SendOrPostCallback
        
        Private updateTestLoggableOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether the credential mode has been fixed, either by the caller or by the
        ''' constructor for a non-local address. While it is False, the Url setter may switch
        ''' default credentials off when the address moves from a local endpoint to a remote one.
        ''' Once it is True, credentials stay exactly as last set.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint from the application settings and assigns it through the shadowed Url
        ''' setter rather than MyBase.Url, so the setter's credential check already runs once here.
        ''' The If below then chooses the credential mode from the address that was just stored.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = Global.Selnero.Shared.WebRefs.My.MySettings.Default.Selnero_Shared_WebRefs_FileAccessServices_FileAccess
            ' Example: an address with host localhost and port 8080 passes the local test, because
            ' 8080 is at or above 1024 and the host matches. Default credentials are turned on and
            ' the flag stays False, so a later move to a remote address can undo this.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This assignment goes through the shadowed setter, which sets the flag to True.
                ' The next line must run after it to put the flag back to False; in the other
                ' order a later move to a remote Url would leave default credentials on.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Any address that fails the local test sets the flag to True at once. From then
                ' on, changing Url never alters UseDefaultCredentials by itself, and the base
                ' default is left untouched.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url, so every assignment made through this type, including the
        ''' constructor's, passes the credential rule below. Code that holds the object as a
        ''' SoapHttpClientProtocol reference reaches the base property instead and skips the rule.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are dropped only when all three conditions hold: the current
                ' address is local, nobody set UseDefaultCredentials explicitly, and the new
                ' address is not local. Example: moving from localhost port 8080 to a remote host
                ' clears them, while moving from localhost 8080 to localhost 9090 keeps them. If
                ' the caller assigned UseDefaultCredentials earlier, nothing changes.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes MyBase directly so the explicit flag stays False. Going through
                    ' Me.UseDefaultCredentials would set the flag to True and block any later
                    ' automatic change.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new address is stored only after the check, because the test above needs the
                ' old value to still be in MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that a credential mode has been chosen. Reading
        ''' it returns the base value unchanged.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment, even one that repeats the current value, marks the choice as
                ' explicit. After that, the Url setter no longer touches credentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each operation has one Completed event, raised when its Async call finishes. Handlers
        ''' get this object as sender, plus an args object built from the call's results, error,
        ''' cancelled flag and userState. The callback reads the handler list only when it fires, so
        ''' a handler attached after the call was queued still receives it.
        ''' </summary>
        Public Event getLastModifiedCompleted As getLastModifiedCompletedEventHandler
        
        Public Event getLastModifiedByInventoryIDCompleted As getLastModifiedByInventoryIDCompletedEventHandler
        
        Public Event isQuestionLiveCompleted As isQuestionLiveCompletedEventHandler
        
        Public Event getQuestionCountCompleted As getQuestionCountCompletedEventHandler
        
        Public Event getQuestionCountByInventoryIDCompleted As getQuestionCountByInventoryIDCompletedEventHandler
        
        Public Event getExamBreakdownCompleted As getExamBreakdownCompletedEventHandler
        
        Public Event isUpdateAvailableCompleted As isUpdateAvailableCompletedEventHandler
        
        Public Event findMissingDiagramsCompleted As findMissingDiagramsCompletedEventHandler
        
        Public Event findMissingExhibitsCompleted As findMissingExhibitsCompletedEventHandler
        
        Public Event getAuthorsTestCompleted As getAuthorsTestCompletedEventHandler
        
        Public Event retrieveCompressedTestCompleted As retrieveCompressedTestCompletedEventHandler
        
        Public Event retrieveCompressedTestLoggableCompleted As retrieveCompressedTestLoggableCompletedEventHandler
        
        Public Event RetrieveExamCompleted As RetrieveExamCompletedEventHandler
        
        Public Event updateCompressedTestCompleted As updateCompressedTestCompletedEventHandler
        
        Public Event updateCompressedTestLoggableCompleted As updateCompressedTestLoggableCompletedEventHandler
        
        Public Event UpdateExamCompleted As UpdateExamCompletedEventHandler
        
        Public Event retrieveSupportFilesCompleted As retrieveSupportFilesCompletedEventHandler
        
        Public Event retrieveSupportFiles1Completed As retrieveSupportFiles1CompletedEventHandler
        
        Public Event getTestInfoCompleted As getTestInfoCompletedEventHandler
        
        Public Event GetExamChangeLogsCompleted As GetExamChangeLogsCompletedEventHandler
        
        Public Event getApplicationFileUpdateByHashCompleted As getApplicationFileUpdateByHashCompletedEventHandler
        
        Public Event getApplicationFileUpdateByHashLoggableCompleted As getApplicationFileUpdateByHashLoggableCompletedEventHandler
        
        Public Event getPlatformUpdateCompleted As getPlatformUpdateCompletedEventHandler
        
        Public Event getPlatformUpdateLoggableCompleted As getPlatformUpdateLoggableCompletedEventHandler
        
        Public Event getApplicationUpdatePackageCompleted As getApplicationUpdatePackageCompletedEventHandler
        
        Public Event getNetsimx7ApplicationUpdatePackageCompleted As getNetsimx7ApplicationUpdatePackageCompletedEventHandler
        
        Public Event getApplicationFileUpdateCompleted As getApplicationFileUpdateCompletedEventHandler
        
        Public Event retrieveTestCompleted As retrieveTestCompletedEventHandler
        
        Public Event retrieveTestLoggableCompleted As retrieveTestLoggableCompletedEventHandler
        
        Public Event updateTestCompleted As updateTestCompletedEventHandler
        
        Public Event updateTestLoggableCompleted As updateTestLoggableCompletedEventHandler
        
        ''' <summary>
        ''' Literal use and the wrapped parameter style set the wire format. The request body is a
        ''' single element named after the operation, with one child element per parameter in
        ''' declaration order, under the request namespace given here. Renaming or reordering
        ''' parameters therefore changes the XML that is sent, and it must still match what the
        ''' service expects.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getLastModified", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getLastModified(ByVal SKU As String) As String
            ' Invoke finds this method's metadata by the name passed, serializes the array in
            ' parameter order and blocks until the reply arrives. It then returns the response
            ' values with the return value at index 0. An error reply or a transport failure is
            ' thrown as an exception from Invoke, so no value is returned in that case.
            Dim results() As Object = Me.Invoke("getLastModified", New Object() {SKU})
            ' A String reply passes straight through; if the response carries no value, Nothing is
            ' returned.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Shorthand that queues the call with Nothing as userState, so the Completed handler
        ''' receives Nothing in its UserState.
        ''' </summary>
        Public Overloads Sub getLastModifiedAsync(ByVal SKU As String)
            Me.getLastModifiedAsync(SKU, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns as soon as the request is queued. userState travels with the call and comes back
        ''' in the event args, so one handler can tell overlapping calls apart. It is also the value
        ''' CancelAsync matches to stop this call.
        ''' </summary>
        Public Overloads Sub getLastModifiedAsync(ByVal SKU As String, ByVal userState As Object)
            ' The delegate is created only on the first asynchronous call of this operation and
            ' kept for every later one.
            If (Me.getLastModifiedOperationCompleted Is Nothing) Then
                Me.getLastModifiedOperationCompleted = AddressOf Me.OngetLastModifiedOperationCompleted
            End If
            ' Sends the same message as the blocking getLastModified. When the reply arrives, the
            ' callback is posted through the synchronization context captured when the call
            ' started, so in a UI application the event is raised on the UI thread.
            Me.InvokeAsync("getLastModified", New Object() {SKU}, Me.getLastModifiedOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' arg is the InvokeCompletedEventArgs that InvokeAsync hands to its callback; the cast
        ''' below depends on that.
        ''' </summary>
        Private Sub OngetLastModifiedOperationCompleted(ByVal arg As Object)
            ' getLastModifiedCompletedEvent is the hidden delegate field Visual Basic creates for
            ' the event. Testing it first avoids building an args object when no handler is
            ' attached.
            If (Not (Me.getLastModifiedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The values are copied unchanged into the event's own args type, and no result is
                ' cast here. A failed or cancelled call still raises the event with Error or
                ' Cancelled set, and the handler has to check those before using any result.
                RaiseEvent getLastModifiedCompleted(Me, New getLastModifiedCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same reply shape as getLastModified, but keyed by an Integer, which the XmlSerializer
        ''' writes as a decimal number element. Zero or negative IDs are sent as they are; nothing
        ''' on this side checks them.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getLastModifiedByInventoryID", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getLastModifiedByInventoryID(ByVal InventoryID As Integer) As String
            ' The boxed Integer keeps its type inside the Object array, so the serializer still
            ' writes it as an int element.
            Dim results() As Object = Me.Invoke("getLastModifiedByInventoryID", New Object() {InventoryID})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getLastModifiedByInventoryIDAsync(ByVal InventoryID As Integer)
            Me.getLastModifiedByInventoryIDAsync(InventoryID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same queuing pattern as the other Async overloads, with the Integer ID as the only
        ''' request value.
        ''' </summary>
        Public Overloads Sub getLastModifiedByInventoryIDAsync(ByVal InventoryID As Integer, ByVal userState As Object)
            If (Me.getLastModifiedByInventoryIDOperationCompleted Is Nothing) Then
                Me.getLastModifiedByInventoryIDOperationCompleted = AddressOf Me.OngetLastModifiedByInventoryIDOperationCompleted
            End If
            Me.InvokeAsync("getLastModifiedByInventoryID", New Object() {InventoryID}, Me.getLastModifiedByInventoryIDOperationCompleted, userState)
        End Sub
        
        Private Sub OngetLastModifiedByInventoryIDOperationCompleted(ByVal arg As Object)
            If (Not (Me.getLastModifiedByInventoryIDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The InventoryID is not echoed back in the args; a handler that needs it should
                ' pass it in userState.
                RaiseEvent getLastModifiedByInventoryIDCompleted(Me, New getLastModifiedByInventoryIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The qid parameter is a Long, so the serializer writes it as a 64-bit long element. The
        ''' reply is a single Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/isQuestionLive", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isQuestionLive(ByVal qid As Long) As Boolean
            Dim results() As Object = Me.Invoke("isQuestionLive", New Object() {qid})
            ' With Option Strict Off, CType turns a missing reply value into False rather than
            ' throwing.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub isQuestionLiveAsync(ByVal qid As Long)
            Me.isQuestionLiveAsync(qid, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the question check. Overlapping checks for different qid values can be told apart
        ''' only by the userState supplied here.
        ''' </summary>
        Public Overloads Sub isQuestionLiveAsync(ByVal qid As Long, ByVal userState As Object)
            If (Me.isQuestionLiveOperationCompleted Is Nothing) Then
                Me.isQuestionLiveOperationCompleted = AddressOf Me.OnisQuestionLiveOperationCompleted
            End If
            Me.InvokeAsync("isQuestionLive", New Object() {qid}, Me.isQuestionLiveOperationCompleted, userState)
        End Sub
        
        Private Sub OnisQuestionLiveOperationCompleted(ByVal arg As Object)
            If (Not (Me.isQuestionLiveCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Boolean result reaches the handler inside the args object built here, not
                ' through a return value.
                RaiseEvent isQuestionLiveCompleted(Me, New isQuestionLiveCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the SKU string and receives a single Integer count.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getQuestionCount", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getQuestionCount(ByVal SKU As String) As Integer
            Dim results() As Object = Me.Invoke("getQuestionCount", New Object() {SKU})
            ' CType unboxes the Integer reply; a missing value would become 0, the same as a real
            ' count of zero.
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub getQuestionCountAsync(ByVal SKU As String)
            Me.getQuestionCountAsync(SKU, Nothing)
        End Sub
        
        ''' <summary>
        ''' The count request runs on the async path without blocking the calling thread.
        ''' </summary>
        Public Overloads Sub getQuestionCountAsync(ByVal SKU As String, ByVal userState As Object)
            If (Me.getQuestionCountOperationCompleted Is Nothing) Then
                Me.getQuestionCountOperationCompleted = AddressOf Me.OngetQuestionCountOperationCompleted
            End If
            Me.InvokeAsync("getQuestionCount", New Object() {SKU}, Me.getQuestionCountOperationCompleted, userState)
        End Sub
        
        Private Sub OngetQuestionCountOperationCompleted(ByVal arg As Object)
            If (Not (Me.getQuestionCountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getQuestionCountCompleted(Me, New getQuestionCountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Integer-keyed twin of getQuestionCount. Both the request value and the reply are
        ''' Integers.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getQuestionCountByInventoryID", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getQuestionCountByInventoryID(ByVal InventoryID As Integer) As Integer
            Dim results() As Object = Me.Invoke("getQuestionCountByInventoryID", New Object() {InventoryID})
            Return CType(results(0),Integer)
        End Function
        
        Public Overloads Sub getQuestionCountByInventoryIDAsync(ByVal InventoryID As Integer)
            Me.getQuestionCountByInventoryIDAsync(InventoryID, Nothing)
        End Sub
        
        ''' <summary>
        ''' The InventoryID is boxed into the argument array exactly as in the blocking call, so
        ''' both paths send the same XML.
        ''' </summary>
        Public Overloads Sub getQuestionCountByInventoryIDAsync(ByVal InventoryID As Integer, ByVal userState As Object)
            If (Me.getQuestionCountByInventoryIDOperationCompleted Is Nothing) Then
                Me.getQuestionCountByInventoryIDOperationCompleted = AddressOf Me.OngetQuestionCountByInventoryIDOperationCompleted
            End If
            Me.InvokeAsync("getQuestionCountByInventoryID", New Object() {InventoryID}, Me.getQuestionCountByInventoryIDOperationCompleted, userState)
        End Sub
        
        Private Sub OngetQuestionCountByInventoryIDOperationCompleted(ByVal arg As Object)
            If (Not (Me.getQuestionCountByInventoryIDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, error, cancelled flag and userState are forwarded unchanged to the
                ' count-by-ID event.
                RaiseEvent getQuestionCountByInventoryIDCompleted(Me, New getQuestionCountByInventoryIDCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns a DataSet that the XmlSerializer rebuilds from the schema and data in the
        ''' response. Its tables and columns are whatever the service sends; nothing here checks
        ''' their shape.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getExamBreakdown", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getExamBreakdown(ByVal SKU As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("getExamBreakdown", New Object() {SKU})
            ' The cast only checks that the reply object is a DataSet, not which tables it holds.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Overloads Sub getExamBreakdownAsync(ByVal SKU As String)
            Me.getExamBreakdownAsync(SKU, Nothing)
        End Sub
        
        ''' <summary>
        ''' The DataSet arrives later in the event args, after it has been deserialized on the
        ''' completion path.
        ''' </summary>
        Public Overloads Sub getExamBreakdownAsync(ByVal SKU As String, ByVal userState As Object)
            If (Me.getExamBreakdownOperationCompleted Is Nothing) Then
                Me.getExamBreakdownOperationCompleted = AddressOf Me.OngetExamBreakdownOperationCompleted
            End If
            Me.InvokeAsync("getExamBreakdown", New Object() {SKU}, Me.getExamBreakdownOperationCompleted, userState)
        End Sub
        
        Private Sub OngetExamBreakdownOperationCompleted(ByVal arg As Object)
            If (Not (Me.getExamBreakdownCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getExamBreakdownCompleted(Me, New getExamBreakdownCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes two strings in the order SKU, then lastUpdate, and returns a Boolean. lastUpdate
        ''' is sent as plain text, so its format must match what the service expects; nothing here
        ''' parses or checks it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/isUpdateAvailable", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function isUpdateAvailable(ByVal SKU As String, ByVal lastUpdate As String) As Boolean
            ' The argument order in this array must match the declared parameter order, because
            ' Invoke pairs values with parameters by position.
            Dim results() As Object = Me.Invoke("isUpdateAvailable", New Object() {SKU, lastUpdate})
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub isUpdateAvailableAsync(ByVal SKU As String, ByVal lastUpdate As String)
            Me.isUpdateAvailableAsync(SKU, lastUpdate, Nothing)
        End Sub
        
        ''' <summary>
        ''' Both strings are captured in the array at call time, so reassigning the caller's
        ''' variables afterwards does not affect the queued request.
        ''' </summary>
        Public Overloads Sub isUpdateAvailableAsync(ByVal SKU As String, ByVal lastUpdate As String, ByVal userState As Object)
            If (Me.isUpdateAvailableOperationCompleted Is Nothing) Then
                Me.isUpdateAvailableOperationCompleted = AddressOf Me.OnisUpdateAvailableOperationCompleted
            End If
            Me.InvokeAsync("isUpdateAvailable", New Object() {SKU, lastUpdate}, Me.isUpdateAvailableOperationCompleted, userState)
        End Sub
        
        Private Sub OnisUpdateAvailableOperationCompleted(ByVal arg As Object)
            If (Not (Me.isUpdateAvailableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Boolean answer and the userState reach the handler together in the
                ' update-check event.
                RaiseEvent isUpdateAvailableCompleted(Me, New isUpdateAvailableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns an array of Diagram objects. The XmlSerializer can produce Nothing when the
        ''' reply element is absent, or an empty array when it is present but empty, so callers
        ''' should handle both.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/findMissingDiagrams", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function findMissingDiagrams(ByVal sku As String) As Diagram()
            Dim results() As Object = Me.Invoke("findMissingDiagrams", New Object() {sku})
            ' The cast checks for a Diagram array; a reply of any other type fails here with an
            ' InvalidCastException.
            Return CType(results(0),Diagram())
        End Function
        
        Public Overloads Sub findMissingDiagramsAsync(ByVal sku As String)
            Me.findMissingDiagramsAsync(sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same sku-only request as the blocking call, delivered through
        ''' findMissingDiagramsCompleted when it finishes.
        ''' </summary>
        Public Overloads Sub findMissingDiagramsAsync(ByVal sku As String, ByVal userState As Object)
            If (Me.findMissingDiagramsOperationCompleted Is Nothing) Then
                Me.findMissingDiagramsOperationCompleted = AddressOf Me.OnfindMissingDiagramsOperationCompleted
            End If
            Me.InvokeAsync("findMissingDiagrams", New Object() {sku}, Me.findMissingDiagramsOperationCompleted, userState)
        End Sub
        
        Private Sub OnfindMissingDiagramsOperationCompleted(ByVal arg As Object)
            If (Not (Me.findMissingDiagramsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent findMissingDiagramsCompleted(Me, New findMissingDiagramsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Exhibit counterpart of findMissingDiagrams, with the same single sku argument and the
        ''' same Nothing-or-empty possibilities for the returned array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/findMissingExhibits", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function findMissingExhibits(ByVal sku As String) As Exhibit()
            Dim results() As Object = Me.Invoke("findMissingExhibits", New Object() {sku})
            Return CType(results(0),Exhibit())
        End Function
        
        Public Overloads Sub findMissingExhibitsAsync(ByVal sku As String)
            Me.findMissingExhibitsAsync(sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Uses its own callback field and event, so diagram and exhibit queries can run at the
        ''' same time without their completions getting mixed up.
        ''' </summary>
        Public Overloads Sub findMissingExhibitsAsync(ByVal sku As String, ByVal userState As Object)
            If (Me.findMissingExhibitsOperationCompleted Is Nothing) Then
                Me.findMissingExhibitsOperationCompleted = AddressOf Me.OnfindMissingExhibitsOperationCompleted
            End If
            Me.InvokeAsync("findMissingExhibits", New Object() {sku}, Me.findMissingExhibitsOperationCompleted, userState)
        End Sub
        
        Private Sub OnfindMissingExhibitsOperationCompleted(ByVal arg As Object)
            If (Not (Me.findMissingExhibitsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent findMissingExhibitsCompleted(Me, New findMissingExhibitsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Overridable lets a derived client replace this blocking call. The Async overloads below
        ''' call InvokeAsync directly, though, so an override here does not affect them. username,
        ''' password and sku are sent in that order as string elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getAuthorsTest", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function getAuthorsTest(ByVal username As String, ByVal password As String, ByVal sku As String) As Test
            Dim results() As Object = Me.Invoke("getAuthorsTest", New Object() {username, password, sku})
            ' The reply is deserialized into a Test object; the cast fails if the response holds a
            ' different type.
            Return CType(results(0),Test)
        End Function
        
        Public Overloads Sub getAuthorsTestAsync(ByVal username As String, ByVal password As String, ByVal sku As String)
            Me.getAuthorsTestAsync(username, password, sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Sends the same three strings as the blocking call. Any override of getAuthorsTest is
        ''' bypassed on this path.
        ''' </summary>
        Public Overloads Sub getAuthorsTestAsync(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal userState As Object)
            If (Me.getAuthorsTestOperationCompleted Is Nothing) Then
                Me.getAuthorsTestOperationCompleted = AddressOf Me.OngetAuthorsTestOperationCompleted
            End If
            Me.InvokeAsync("getAuthorsTest", New Object() {username, password, sku}, Me.getAuthorsTestOperationCompleted, userState)
        End Sub
        
        Private Sub OngetAuthorsTestOperationCompleted(ByVal arg As Object)
            If (Not (Me.getAuthorsTestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The Test object arrives inside the args, with Error set instead when the call
                ' failed.
                RaiseEvent getAuthorsTestCompleted(Me, New getAuthorsTestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The key byte array and the reply bytes are marked base64Binary, so they travel as base64
        ''' text and are decoded back to bytes. What the bytes contain is not examined here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/retrieveCompressedTest", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function retrieveCompressedTest(ByVal userName As String, ByVal passWord As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("retrieveCompressedTest", New Object() {userName, passWord, keyToEncryptWith, SKU})
            ' A missing reply element yields Nothing rather than an empty array, so callers should
            ' check for both before reading the bytes.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveCompressedTestAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String)
            Me.retrieveCompressedTestAsync(userName, passWord, keyToEncryptWith, SKU, Nothing)
        End Sub
        
        ''' <summary>
        ''' The byte array is placed in the argument array by reference. Changing its contents
        ''' before the request is serialized could alter what is sent.
        ''' </summary>
        Public Overloads Sub retrieveCompressedTestAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal userState As Object)
            If (Me.retrieveCompressedTestOperationCompleted Is Nothing) Then
                Me.retrieveCompressedTestOperationCompleted = AddressOf Me.OnretrieveCompressedTestOperationCompleted
            End If
            Me.InvokeAsync("retrieveCompressedTest", New Object() {userName, passWord, keyToEncryptWith, SKU}, Me.retrieveCompressedTestOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs on the captured synchronization context once the compressed-test reply, or an
        ''' error, has arrived.
        ''' </summary>
        Private Sub OnretrieveCompressedTestOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveCompressedTestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent retrieveCompressedTestCompleted(Me, New retrieveCompressedTestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same as retrieveCompressedTest with a Boolean logRequest added as the last element. The
        ''' service receives it as an extra child of the request wrapper.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/retrieveCompressedTestLoggable", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function retrieveCompressedTestLoggable(ByVal userName As String, ByVal passWord As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal logRequest As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' logRequest must stay last in this array to match its position in the method
            ' signature.
            Dim results() As Object = Me.Invoke("retrieveCompressedTestLoggable", New Object() {userName, passWord, keyToEncryptWith, SKU, logRequest})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveCompressedTestLoggableAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal logRequest As Boolean)
            Me.retrieveCompressedTestLoggableAsync(userName, passWord, keyToEncryptWith, SKU, logRequest, Nothing)
        End Sub
        
        ''' <summary>
        ''' The Loggable variant has its own callback field and event, separate from the
        ''' non-loggable call.
        ''' </summary>
        Public Overloads Sub retrieveCompressedTestLoggableAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal logRequest As Boolean, ByVal userState As Object)
            If (Me.retrieveCompressedTestLoggableOperationCompleted Is Nothing) Then
                Me.retrieveCompressedTestLoggableOperationCompleted = AddressOf Me.OnretrieveCompressedTestLoggableOperationCompleted
            End If
            Me.InvokeAsync("retrieveCompressedTestLoggable", New Object() {userName, passWord, keyToEncryptWith, SKU, logRequest}, Me.retrieveCompressedTestLoggableOperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveCompressedTestLoggableOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveCompressedTestLoggableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent retrieveCompressedTestLoggableCompleted(Me, New retrieveCompressedTestLoggableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes uN as a string and pH as a byte array, then the key, SKU, EID and asDemo. pH and
        ''' keyToEncryptWith are both written as base64 elements, and the reply bytes come back the
        ''' same way.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/RetrieveExam", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function RetrieveExam(ByVal uN As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal pH() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal EID As String, ByVal asDemo As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Six values in declaration order; swapping EID and SKU would compile, since both are
            ' strings, but would send each value under the other's element.
            Dim results() As Object = Me.Invoke("RetrieveExam", New Object() {uN, pH, keyToEncryptWith, SKU, EID, asDemo})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub RetrieveExamAsync(ByVal uN As String, ByVal pH() As Byte, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal EID As String, ByVal asDemo As Boolean)
            Me.RetrieveExamAsync(uN, pH, keyToEncryptWith, SKU, EID, asDemo, Nothing)
        End Sub
        
        ''' <summary>
        ''' All six request values are captured when the call is queued, and userState is carried
        ''' alongside them to the completion event.
        ''' </summary>
        Public Overloads Sub RetrieveExamAsync(ByVal uN As String, ByVal pH() As Byte, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal EID As String, ByVal asDemo As Boolean, ByVal userState As Object)
            If (Me.RetrieveExamOperationCompleted Is Nothing) Then
                Me.RetrieveExamOperationCompleted = AddressOf Me.OnRetrieveExamOperationCompleted
            End If
            Me.InvokeAsync("RetrieveExam", New Object() {uN, pH, keyToEncryptWith, SKU, EID, asDemo}, Me.RetrieveExamOperationCompleted, userState)
        End Sub
        
        Private Sub OnRetrieveExamOperationCompleted(ByVal arg As Object)
            If (Not (Me.RetrieveExamCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event's args wrap the base64-decoded reply together with the call's error
                ' and cancelled state.
                RaiseEvent RetrieveExamCompleted(Me, New RetrieveExamCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Extends the compressed retrieval with a lastUpdate string placed after SKU. The result
        ''' is again base64-decoded bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/updateCompressedTest", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function updateCompressedTest(ByVal userName As String, ByVal passWord As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The five values follow the signature order; lastUpdate goes last as a plain string
            ' element.
            Dim results() As Object = Me.Invoke("updateCompressedTest", New Object() {userName, passWord, keyToEncryptWith, SKU, lastUpdate})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub updateCompressedTestAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String)
            Me.updateCompressedTestAsync(userName, passWord, keyToEncryptWith, SKU, lastUpdate, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the compressed update request. Its completion goes only to
        ''' updateCompressedTestCompleted.
        ''' </summary>
        Public Overloads Sub updateCompressedTestAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal userState As Object)
            If (Me.updateCompressedTestOperationCompleted Is Nothing) Then
                Me.updateCompressedTestOperationCompleted = AddressOf Me.OnupdateCompressedTestOperationCompleted
            End If
            Me.InvokeAsync("updateCompressedTest", New Object() {userName, passWord, keyToEncryptWith, SKU, lastUpdate}, Me.updateCompressedTestOperationCompleted, userState)
        End Sub
        
        Private Sub OnupdateCompressedTestOperationCompleted(ByVal arg As Object)
            If (Not (Me.updateCompressedTestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent updateCompressedTestCompleted(Me, New updateCompressedTestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' updateCompressedTest with logRequest appended after lastUpdate as a Boolean element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/updateCompressedTestLoggable", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function updateCompressedTestLoggable(ByVal userName As String, ByVal passWord As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal logRequest As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("updateCompressedTestLoggable", New Object() {userName, passWord, keyToEncryptWith, SKU, lastUpdate, logRequest})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub updateCompressedTestLoggableAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal logRequest As Boolean)
            Me.updateCompressedTestLoggableAsync(userName, passWord, keyToEncryptWith, SKU, lastUpdate, logRequest, Nothing)
        End Sub
        
        ''' <summary>
        ''' Seven parameters, with userState last and kept only on the client side, not sent to the
        ''' service.
        ''' </summary>
        Public Overloads Sub updateCompressedTestLoggableAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal logRequest As Boolean, ByVal userState As Object)
            If (Me.updateCompressedTestLoggableOperationCompleted Is Nothing) Then
                Me.updateCompressedTestLoggableOperationCompleted = AddressOf Me.OnupdateCompressedTestLoggableOperationCompleted
            End If
            Me.InvokeAsync("updateCompressedTestLoggable", New Object() {userName, passWord, keyToEncryptWith, SKU, lastUpdate, logRequest}, Me.updateCompressedTestLoggableOperationCompleted, userState)
        End Sub
        
        Private Sub OnupdateCompressedTestLoggableOperationCompleted(ByVal arg As Object)
            If (Not (Me.updateCompressedTestLoggableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent updateCompressedTestLoggableCompleted(Me, New updateCompressedTestLoggableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Shaped like RetrieveExam, but lastUpdate takes the place of EID. uN, pH, key, SKU,
        ''' lastUpdate and asDemo are sent in that order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/UpdateExam", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function UpdateExam(ByVal uN As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal pH() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal asDemo As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' pH and keyToEncryptWith are byte arrays and are written as base64; the remaining
            ' values go as plain elements.
            Dim results() As Object = Me.Invoke("UpdateExam", New Object() {uN, pH, keyToEncryptWith, SKU, lastUpdate, asDemo})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub UpdateExamAsync(ByVal uN As String, ByVal pH() As Byte, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal asDemo As Boolean)
            Me.UpdateExamAsync(uN, pH, keyToEncryptWith, SKU, lastUpdate, asDemo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the exam update. Its completion is kept apart from RetrieveExam's by its own
        ''' field and event.
        ''' </summary>
        Public Overloads Sub UpdateExamAsync(ByVal uN As String, ByVal pH() As Byte, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal asDemo As Boolean, ByVal userState As Object)
            If (Me.UpdateExamOperationCompleted Is Nothing) Then
                Me.UpdateExamOperationCompleted = AddressOf Me.OnUpdateExamOperationCompleted
            End If
            Me.InvokeAsync("UpdateExam", New Object() {uN, pH, keyToEncryptWith, SKU, lastUpdate, asDemo}, Me.UpdateExamOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateExamOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateExamCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent UpdateExamCompleted(Me, New UpdateExamCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends userName and password as strings, updateManifest as base64 bytes and SKU as a
        ''' string, and receives base64-decoded bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/retrieveSupportFiles", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function retrieveSupportFiles(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte, ByVal SKU As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("retrieveSupportFiles", New Object() {userName, password, updateManifest, SKU})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveSupportFilesAsync(ByVal userName As String, ByVal password As String, ByVal updateManifest() As Byte, ByVal SKU As String)
            Me.retrieveSupportFilesAsync(userName, password, updateManifest, SKU, Nothing)
        End Sub
        
        ''' <summary>
        ''' First of two Async families for the support files. This one matches the overload that
        ''' takes a string password.
        ''' </summary>
        Public Overloads Sub retrieveSupportFilesAsync(ByVal userName As String, ByVal password As String, ByVal updateManifest() As Byte, ByVal SKU As String, ByVal userState As Object)
            If (Me.retrieveSupportFilesOperationCompleted Is Nothing) Then
                Me.retrieveSupportFilesOperationCompleted = AddressOf Me.OnretrieveSupportFilesOperationCompleted
            End If
            Me.InvokeAsync("retrieveSupportFiles", New Object() {userName, password, updateManifest, SKU}, Me.retrieveSupportFilesOperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveSupportFilesOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveSupportFilesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent retrieveSupportFilesCompleted(Me, New retrieveSupportFilesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The second overload shares its Visual Basic name with the one above. MessageName gives
        ''' it the distinct name retrieveSupportFiles1 inside this client, while the SOAP action,
        ''' request element and response element all use RetrieveSupportFiles2, and the result
        ''' element is RetrieveSupportFiles2Result. The two overloads differ in type only in pH
        ''' being a byte array instead of a password string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/RetrieveSupportFiles2",  _
         RequestElementName:="RetrieveSupportFiles2", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseElementName:="RetrieveSupportFiles2Response", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped),  _
         System.Web.Services.WebMethodAttribute(MessageName:="retrieveSupportFiles1")>  _
        Public Overloads Overridable Function retrieveSupportFiles(ByVal uN As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal pH() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte, ByVal SKU As String) As <System.Xml.Serialization.XmlElementAttribute("RetrieveSupportFiles2Result", DataType:="base64Binary")> Byte()
            ' Invoke must be given retrieveSupportFiles1, the message name, because the shared
            ' method name would be ambiguous between the two overloads. On the wire the request
            ' still goes out as RetrieveSupportFiles2.
            Dim results() As Object = Me.Invoke("retrieveSupportFiles1", New Object() {uN, pH, updateManifest, SKU})
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The Async methods carry the 1 suffix because Async overloads of both versions would
        ''' otherwise have clashing parameter lists in some cases and unclear names in all of them.
        ''' </summary>
        Public Overloads Sub retrieveSupportFiles1Async(ByVal uN As String, ByVal pH() As Byte, ByVal updateManifest() As Byte, ByVal SKU As String)
            Me.retrieveSupportFiles1Async(uN, pH, updateManifest, SKU, Nothing)
        End Sub
        
        Public Overloads Sub retrieveSupportFiles1Async(ByVal uN As String, ByVal pH() As Byte, ByVal updateManifest() As Byte, ByVal SKU As String, ByVal userState As Object)
            If (Me.retrieveSupportFiles1OperationCompleted Is Nothing) Then
                Me.retrieveSupportFiles1OperationCompleted = AddressOf Me.OnretrieveSupportFiles1OperationCompleted
            End If
            ' The message name passed here must match the one in the attribute, or InvokeAsync
            ' cannot find the method's metadata.
            Me.InvokeAsync("retrieveSupportFiles1", New Object() {uN, pH, updateManifest, SKU}, Me.retrieveSupportFiles1OperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveSupportFiles1OperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveSupportFiles1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent retrieveSupportFiles1Completed(Me, New retrieveSupportFiles1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes a single sku and returns a TestInfo object deserialized from the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getTestInfo", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getTestInfo(ByVal sku As String) As TestInfo
            Dim results() As Object = Me.Invoke("getTestInfo", New Object() {sku})
            Return CType(results(0),TestInfo)
        End Function
        
        Public Overloads Sub getTestInfoAsync(ByVal sku As String)
            Me.getTestInfoAsync(sku, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the info lookup; the TestInfo arrives later in getTestInfoCompleted's args.
        ''' </summary>
        Public Overloads Sub getTestInfoAsync(ByVal sku As String, ByVal userState As Object)
            If (Me.getTestInfoOperationCompleted Is Nothing) Then
                Me.getTestInfoOperationCompleted = AddressOf Me.OngetTestInfoOperationCompleted
            End If
            Me.InvokeAsync("getTestInfo", New Object() {sku}, Me.getTestInfoOperationCompleted, userState)
        End Sub
        
        Private Sub OngetTestInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.getTestInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getTestInfoCompleted(Me, New getTestInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends an Integer examId and receives the change logs as a single String. Nothing here
        ''' splits or parses that text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/GetExamChangeLogs", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetExamChangeLogs(ByVal examId As Integer) As String
            Dim results() As Object = Me.Invoke("GetExamChangeLogs", New Object() {examId})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetExamChangeLogsAsync(ByVal examId As Integer)
            Me.GetExamChangeLogsAsync(examId, Nothing)
        End Sub
        
        ''' <summary>
        ''' Like the other Async overloads, this returns before the service replies, so the
        ''' change-log text arrives only through the event.
        ''' </summary>
        Public Overloads Sub GetExamChangeLogsAsync(ByVal examId As Integer, ByVal userState As Object)
            If (Me.GetExamChangeLogsOperationCompleted Is Nothing) Then
                Me.GetExamChangeLogsOperationCompleted = AddressOf Me.OnGetExamChangeLogsOperationCompleted
            End If
            Me.InvokeAsync("GetExamChangeLogs", New Object() {examId}, Me.GetExamChangeLogsOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetExamChangeLogsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetExamChangeLogsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetExamChangeLogsCompleted(Me, New GetExamChangeLogsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' fileName is a string, usersHash is sent as base64 and fromBeta as a Boolean; the reply
        ''' is base64-decoded bytes. What the service compares the hash against is not visible here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getApplicationFileUpdateByHash", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationFileUpdateByHash(ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte, ByVal fromBeta As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The three values follow the signature order, with the hash bytes in the middle as
            ' base64.
            Dim results() As Object = Me.Invoke("getApplicationFileUpdateByHash", New Object() {fileName, usersHash, fromBeta})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getApplicationFileUpdateByHashAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean)
            Me.getApplicationFileUpdateByHashAsync(fileName, usersHash, fromBeta, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the hash-based file request with the same three values as the blocking call.
        ''' </summary>
        Public Overloads Sub getApplicationFileUpdateByHashAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationFileUpdateByHashOperationCompleted Is Nothing) Then
                Me.getApplicationFileUpdateByHashOperationCompleted = AddressOf Me.OngetApplicationFileUpdateByHashOperationCompleted
            End If
            Me.InvokeAsync("getApplicationFileUpdateByHash", New Object() {fileName, usersHash, fromBeta}, Me.getApplicationFileUpdateByHashOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationFileUpdateByHashOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationFileUpdateByHashCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationFileUpdateByHashCompleted(Me, New getApplicationFileUpdateByHashCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The hash-based file request with logRequest appended as a fourth value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getApplicationFileUpdateByHashLoggable", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationFileUpdateByHashLoggable(ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal logRequest As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("getApplicationFileUpdateByHashLoggable", New Object() {fileName, usersHash, fromBeta, logRequest})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getApplicationFileUpdateByHashLoggableAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal logRequest As Boolean)
            Me.getApplicationFileUpdateByHashLoggableAsync(fileName, usersHash, fromBeta, logRequest, Nothing)
        End Sub
        
        ''' <summary>
        ''' Loggable variant with its own completion event; a handler on the non-loggable event does
        ''' not see these replies.
        ''' </summary>
        Public Overloads Sub getApplicationFileUpdateByHashLoggableAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal fromBeta As Boolean, ByVal logRequest As Boolean, ByVal userState As Object)
            If (Me.getApplicationFileUpdateByHashLoggableOperationCompleted Is Nothing) Then
                Me.getApplicationFileUpdateByHashLoggableOperationCompleted = AddressOf Me.OngetApplicationFileUpdateByHashLoggableOperationCompleted
            End If
            Me.InvokeAsync("getApplicationFileUpdateByHashLoggable", New Object() {fileName, usersHash, fromBeta, logRequest}, Me.getApplicationFileUpdateByHashLoggableOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationFileUpdateByHashLoggableOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationFileUpdateByHashLoggableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationFileUpdateByHashLoggableCompleted(Me, New getApplicationFileUpdateByHashLoggableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes only fileName and the usersHash bytes, with no fromBeta flag, and returns
        ''' base64-decoded bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getPlatformUpdate", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getPlatformUpdate(ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("getPlatformUpdate", New Object() {fileName, usersHash})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getPlatformUpdateAsync(ByVal fileName As String, ByVal usersHash() As Byte)
            Me.getPlatformUpdateAsync(fileName, usersHash, Nothing)
        End Sub
        
        ''' <summary>
        ''' Two request values plus userState; the update bytes come back through
        ''' getPlatformUpdateCompleted.
        ''' </summary>
        Public Overloads Sub getPlatformUpdateAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal userState As Object)
            If (Me.getPlatformUpdateOperationCompleted Is Nothing) Then
                Me.getPlatformUpdateOperationCompleted = AddressOf Me.OngetPlatformUpdateOperationCompleted
            End If
            Me.InvokeAsync("getPlatformUpdate", New Object() {fileName, usersHash}, Me.getPlatformUpdateOperationCompleted, userState)
        End Sub
        
        Private Sub OngetPlatformUpdateOperationCompleted(ByVal arg As Object)
            If (Not (Me.getPlatformUpdateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getPlatformUpdateCompleted(Me, New getPlatformUpdateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' getPlatformUpdate with a trailing logRequest Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getPlatformUpdateLoggable", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getPlatformUpdateLoggable(ByVal fileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal usersHash() As Byte, ByVal logRequest As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("getPlatformUpdateLoggable", New Object() {fileName, usersHash, logRequest})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getPlatformUpdateLoggableAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal logRequest As Boolean)
            Me.getPlatformUpdateLoggableAsync(fileName, usersHash, logRequest, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the loggable platform request; its completion goes only to
        ''' getPlatformUpdateLoggableCompleted.
        ''' </summary>
        Public Overloads Sub getPlatformUpdateLoggableAsync(ByVal fileName As String, ByVal usersHash() As Byte, ByVal logRequest As Boolean, ByVal userState As Object)
            If (Me.getPlatformUpdateLoggableOperationCompleted Is Nothing) Then
                Me.getPlatformUpdateLoggableOperationCompleted = AddressOf Me.OngetPlatformUpdateLoggableOperationCompleted
            End If
            Me.InvokeAsync("getPlatformUpdateLoggable", New Object() {fileName, usersHash, logRequest}, Me.getPlatformUpdateLoggableOperationCompleted, userState)
        End Sub
        
        Private Sub OngetPlatformUpdateLoggableOperationCompleted(ByVal arg As Object)
            If (Not (Me.getPlatformUpdateLoggableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getPlatformUpdateLoggableCompleted(Me, New getPlatformUpdateLoggableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends updateManifest as base64 with the fromBeta flag, and returns package bytes decoded
        ''' from base64.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getApplicationUpdatePackage", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationUpdatePackage(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte, ByVal fromBeta As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("getApplicationUpdatePackage", New Object() {updateManifest, fromBeta})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getApplicationUpdatePackageAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean)
            Me.getApplicationUpdatePackageAsync(updateManifest, fromBeta, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the package request without blocking; a large reply is decoded before the event
        ''' is raised.
        ''' </summary>
        Public Overloads Sub getApplicationUpdatePackageAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationUpdatePackageOperationCompleted Is Nothing) Then
                Me.getApplicationUpdatePackageOperationCompleted = AddressOf Me.OngetApplicationUpdatePackageOperationCompleted
            End If
            Me.InvokeAsync("getApplicationUpdatePackage", New Object() {updateManifest, fromBeta}, Me.getApplicationUpdatePackageOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationUpdatePackageOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationUpdatePackageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationUpdatePackageCompleted(Me, New getApplicationUpdatePackageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same parameters and reply type as getApplicationUpdatePackage; only the action and
        ''' element names differ. Swapping one call for the other compiles without complaint but
        ''' asks the service for a different operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getNetsimx7ApplicationUpdatePackage", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getNetsimx7ApplicationUpdatePackage(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal updateManifest() As Byte, ByVal fromBeta As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("getNetsimx7ApplicationUpdatePackage", New Object() {updateManifest, fromBeta})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getNetsimx7ApplicationUpdatePackageAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean)
            Me.getNetsimx7ApplicationUpdatePackageAsync(updateManifest, fromBeta, Nothing)
        End Sub
        
        ''' <summary>
        ''' Kept apart from the getApplicationUpdatePackage completion by its own field and event.
        ''' </summary>
        Public Overloads Sub getNetsimx7ApplicationUpdatePackageAsync(ByVal updateManifest() As Byte, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getNetsimx7ApplicationUpdatePackageOperationCompleted Is Nothing) Then
                Me.getNetsimx7ApplicationUpdatePackageOperationCompleted = AddressOf Me.OngetNetsimx7ApplicationUpdatePackageOperationCompleted
            End If
            Me.InvokeAsync("getNetsimx7ApplicationUpdatePackage", New Object() {updateManifest, fromBeta}, Me.getNetsimx7ApplicationUpdatePackageOperationCompleted, userState)
        End Sub
        
        Private Sub OngetNetsimx7ApplicationUpdatePackageOperationCompleted(ByVal arg As Object)
            If (Not (Me.getNetsimx7ApplicationUpdatePackageCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getNetsimx7ApplicationUpdatePackageCompleted(Me, New getNetsimx7ApplicationUpdatePackageCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Here usersVersion is a plain string rather than a hash, and only the reply carries the
        ''' base64Binary mark. fileName, usersVersion and fromBeta are sent in that order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/getApplicationFileUpdate", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getApplicationFileUpdate(ByVal fileName As String, ByVal usersVersion As String, ByVal fromBeta As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("getApplicationFileUpdate", New Object() {fileName, usersVersion, fromBeta})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getApplicationFileUpdateAsync(ByVal fileName As String, ByVal usersVersion As String, ByVal fromBeta As Boolean)
            Me.getApplicationFileUpdateAsync(fileName, usersVersion, fromBeta, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the version-based file request; the bytes arrive later in
        ''' getApplicationFileUpdateCompleted.
        ''' </summary>
        Public Overloads Sub getApplicationFileUpdateAsync(ByVal fileName As String, ByVal usersVersion As String, ByVal fromBeta As Boolean, ByVal userState As Object)
            If (Me.getApplicationFileUpdateOperationCompleted Is Nothing) Then
                Me.getApplicationFileUpdateOperationCompleted = AddressOf Me.OngetApplicationFileUpdateOperationCompleted
            End If
            Me.InvokeAsync("getApplicationFileUpdate", New Object() {fileName, usersVersion, fromBeta}, Me.getApplicationFileUpdateOperationCompleted, userState)
        End Sub
        
        Private Sub OngetApplicationFileUpdateOperationCompleted(ByVal arg As Object)
            If (Not (Me.getApplicationFileUpdateCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getApplicationFileUpdateCompleted(Me, New getApplicationFileUpdateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same signature as retrieveCompressedTest; in this client the two differ only in the
        ''' operation name sent. Overridable, but as with the others, the Async path does not go
        ''' through an override.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/retrieveTest", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function retrieveTest(ByVal userName As String, ByVal passWord As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("retrieveTest", New Object() {userName, passWord, keyToEncryptWith, SKU})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveTestAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String)
            Me.retrieveTestAsync(userName, passWord, keyToEncryptWith, SKU, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues the retrieveTest request with the key bytes marked for base64 like the blocking
        ''' call.
        ''' </summary>
        Public Overloads Sub retrieveTestAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal userState As Object)
            If (Me.retrieveTestOperationCompleted Is Nothing) Then
                Me.retrieveTestOperationCompleted = AddressOf Me.OnretrieveTestOperationCompleted
            End If
            Me.InvokeAsync("retrieveTest", New Object() {userName, passWord, keyToEncryptWith, SKU}, Me.retrieveTestOperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveTestOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveTestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent retrieveTestCompleted(Me, New retrieveTestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' retrieveTest with logRequest as a fifth, trailing value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/retrieveTestLoggable", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function retrieveTestLoggable(ByVal userName As String, ByVal passWord As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal logRequest As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("retrieveTestLoggable", New Object() {userName, passWord, keyToEncryptWith, SKU, logRequest})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub retrieveTestLoggableAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal logRequest As Boolean)
            Me.retrieveTestLoggableAsync(userName, passWord, keyToEncryptWith, SKU, logRequest, Nothing)
        End Sub
        
        ''' <summary>
        ''' Loggable retrieval queued with its own callback field, separate from retrieveTest.
        ''' </summary>
        Public Overloads Sub retrieveTestLoggableAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal logRequest As Boolean, ByVal userState As Object)
            If (Me.retrieveTestLoggableOperationCompleted Is Nothing) Then
                Me.retrieveTestLoggableOperationCompleted = AddressOf Me.OnretrieveTestLoggableOperationCompleted
            End If
            Me.InvokeAsync("retrieveTestLoggable", New Object() {userName, passWord, keyToEncryptWith, SKU, logRequest}, Me.retrieveTestLoggableOperationCompleted, userState)
        End Sub
        
        Private Sub OnretrieveTestLoggableOperationCompleted(ByVal arg As Object)
            If (Not (Me.retrieveTestLoggableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent retrieveTestLoggableCompleted(Me, New retrieveTestLoggableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same parameters as updateCompressedTest, sent to the updateTest operation; the reply
        ''' bytes are base64-decoded.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/updateTest", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function updateTest(ByVal userName As String, ByVal passWord As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("updateTest", New Object() {userName, passWord, keyToEncryptWith, SKU, lastUpdate})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub updateTestAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String)
            Me.updateTestAsync(userName, passWord, keyToEncryptWith, SKU, lastUpdate, Nothing)
        End Sub
        
        ''' <summary>
        ''' Queues updateTest; handlers for updateCompressedTestCompleted do not receive these
        ''' completions.
        ''' </summary>
        Public Overloads Sub updateTestAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal userState As Object)
            If (Me.updateTestOperationCompleted Is Nothing) Then
                Me.updateTestOperationCompleted = AddressOf Me.OnupdateTestOperationCompleted
            End If
            Me.InvokeAsync("updateTest", New Object() {userName, passWord, keyToEncryptWith, SKU, lastUpdate}, Me.updateTestOperationCompleted, userState)
        End Sub
        
        Private Sub OnupdateTestOperationCompleted(ByVal arg As Object)
            If (Not (Me.updateTestCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent updateTestCompleted(Me, New updateTestCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' updateTest with logRequest after lastUpdate; this is the last operation in the class.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://services.selnero.com/StandAloneTestEngineServices/FileAccess/updateTestLoggable", RequestNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", ResponseNamespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Overloads Overridable Function updateTestLoggable(ByVal userName As String, ByVal passWord As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal logRequest As Boolean) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("updateTestLoggable", New Object() {userName, passWord, keyToEncryptWith, SKU, lastUpdate, logRequest})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub updateTestLoggableAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal logRequest As Boolean)
            Me.updateTestLoggableAsync(userName, passWord, keyToEncryptWith, SKU, lastUpdate, logRequest, Nothing)
        End Sub
        
        ''' <summary>
        ''' The final Async overload, following the same queue-and-callback pattern as every
        ''' operation above.
        ''' </summary>
        Public Overloads Sub updateTestLoggableAsync(ByVal userName As String, ByVal passWord As String, ByVal keyToEncryptWith() As Byte, ByVal SKU As String, ByVal lastUpdate As String, ByVal logRequest As Boolean, ByVal userState As Object)
            If (Me.updateTestLoggableOperationCompleted Is Nothing) Then
                Me.updateTestLoggableOperationCompleted = AddressOf Me.OnupdateTestLoggableOperationCompleted
            End If
            Me.InvokeAsync("updateTestLoggable", New Object() {userName, passWord, keyToEncryptWith, SKU, lastUpdate, logRequest}, Me.updateTestLoggableOperationCompleted, userState)
        End Sub
        
        Private Sub OnupdateTestLoggableOperationCompleted(ByVal arg As Object)
            If (Not (Me.updateTestLoggableCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The last completion handler, raising updateTestLoggableCompleted with the values
                ' copied from the invoke args.
                RaiseEvent updateTestLoggableCompleted(Me, New updateTestLoggableCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes through to the base class. A pending Async call started with the same userState
        ''' is cancelled, and its Completed event then reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats an address as local only when its host equals localHost, ignoring case, and its
        ''' port is 1024 or higher. Example: port 8080 on LOCALHOST gives True, port 1024 gives
        ''' True, and localhost on the default port 80 gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing, or the String.Empty instance itself, returns False without parsing. Because
            ' Is compares references, any other empty string goes on to the Uri constructor.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri needs an absolute address; a relative or malformed string makes it throw a
            ' UriFormatException, which reaches the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' When the address has no explicit port, Uri reports the scheme default, for example
            ' 80 for http. Such an address fails the port test even if the host is localhost.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
