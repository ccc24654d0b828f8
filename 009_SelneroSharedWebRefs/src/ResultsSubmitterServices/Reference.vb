' Wraps a SOAP web service that returns and stores test results. The ResultsSubmitter proxy sends
' every call through SoapHttpClientProtocol, either blocking with Invoke or non-blocking with
' InvokeAsync followed by a completion event. Results come back as arrays of the report classes
' declared here. Each asynchronous operation has its own event-args class, whose Result property
' rethrows any failure. One piece of state is shared: a flag recording whether
' UseDefaultCredentials was set by the caller. The Url setter reads that flag before deciding
' whether to turn default credentials off.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ResultsSubmitterServices

    ''' <summary>
    ''' Client proxy for the ResultsSubmitter SOAP binding. The XmlInclude of Object() lets the XML
    ''' serializer read the untyped array that getResultsTemp2 returns. One instance holds the URL,
    ''' the credential settings and all pending asynchronous calls, so its settings apply to every
    ''' operation made through it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="ResultsSubmitterSoap", [Namespace]:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter"), _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Object()))> _
    Public Class ResultsSubmitter
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' One completion callback per operation. Each is created on the first asynchronous call of
        ''' its operation and reused for every later call.
        ''' </summary>
        Private getResultsTemp2OperationCompleted As System.Threading.SendOrPostCallback

        Private getResultsTempOperationCompleted As System.Threading.SendOrPostCallback

        Private getCatResultsTempOperationCompleted As System.Threading.SendOrPostCallback

        Private submitResultsOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' True once the caller assigns UseDefaultCredentials, or when the starting URL was not
        ''' local. While it is False, moving Url from a local address to a remote one turns default
        ''' credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' Takes the endpoint from application settings. Windows default credentials are turned on
        ''' only when that endpoint counts as local.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' Goes through the shadowed Url setter below, so its local-to-remote check runs during
            ' construction too.
            Me.Url = My.MySettings.Default.Selnero_Shared_WebRefs_ResultsSubmitterServices_ResultsSubmitter

            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed property, which sets the explicit flag to True as
                ' a side effect.
                Me.UseDefaultCredentials = true
                ' Must follow the line above, to mark the credentials as turned on automatically
                ' rather than by the caller. Without it, a later move to a remote Url would leave
                ' default credentials on.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' A remote starting URL is treated as an explicit choice, so later Url changes
                ' never alter UseDefaultCredentials.
                Me.useDefaultCredentialsSetExplicitly = true
            End If

        End Sub

        ''' <summary>
        ''' Hides the base Url so that an assignment can undo default credentials that the
        ''' constructor turned on automatically.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set(ByVal value As String)
                ' All three conditions must hold: the current URL is local, the credentials were
                ' enabled automatically, and the new URL is not local. For example, moving from
                ' localhost on port 8080 to a remote host name clears the credentials. Moving from
                ' one localhost port to another leaves them alone.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true) _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false)) _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes to MyBase rather than the shadowed property, so the explicit flag
                    ' stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Assigned only after the check, because the check has to read the old address
                ' from MyBase.Url.
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Any assignment counts as the caller's explicit choice, even one that repeats the current
        ''' value. From then on, Url changes no longer touch the setting.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set(ByVal value As Boolean)
                MyBase.UseDefaultCredentials = value
                ' After this, the setter's condition can never hold again for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Raised through the callback passed to InvokeAsync, and only when at least one handler is
        ''' attached.
        ''' </summary>
        Public Event getResultsTemp2Completed As getResultsTemp2CompletedEventHandler

        Public Event getResultsTempCompleted As getResultsTempCompletedEventHandler

        Public Event getCatResultsTempCompleted As getCatResultsTempCompletedEventHandler

        Public Event submitResultsCompleted As submitResultsCompletedEventHandler

        ''' <summary>
        ''' Document/literal wrapped style: the parameters become child elements of a single request
        ''' element named after the operation, in the service namespace.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter/getResultsTem" & _
                "p2", RequestNamespace:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter", ResponseNamespace:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function getResultsTemp2(ByVal username As String, ByVal password As String, ByVal sku As String) As Object()
            ' Invoke matches array entries to this method's parameters by position, so the order
            ' must stay username, password, sku. The call blocks until the response arrives and
            ' throws a SoapException on a SOAP fault.
            Dim results() As Object = Me.Invoke("getResultsTemp2", New Object() {username, password, sku})
            ' Element 0 of the returned array holds the operation's return value, cast back to an
            ' untyped Object array.
            Return CType(results(0), Object())
        End Function

        Public Overloads Sub getResultsTemp2Async(ByVal username As String, ByVal password As String, ByVal sku As String)
            Me.getResultsTemp2Async(username, password, sku, Nothing)
        End Sub

        ''' <summary>
        ''' userState tags this call for the completion event and for CancelAsync. The
        ''' three-argument overload passes Nothing instead.
        ''' </summary>
        Public Overloads Sub getResultsTemp2Async(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal userState As Object)
            ' The null check creates the callback delegate only once per proxy instance.
            If (Me.getResultsTemp2OperationCompleted Is Nothing) Then
                Me.getResultsTemp2OperationCompleted = AddressOf Me.OngetResultsTemp2OperationCompleted
            End If
            ' Returns at once. The response, error or cancellation later arrives at
            ' OngetResultsTemp2OperationCompleted.
            Me.InvokeAsync("getResultsTemp2", New Object() {username, password, sku}, Me.getResultsTemp2OperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Receives the base class's InvokeCompletedEventArgs and repackages its results, error,
        ''' cancel flag and userState into the typed args for this operation.
        ''' </summary>
        Private Sub OngetResultsTemp2OperationCompleted(ByVal arg As Object)
            ' getResultsTemp2CompletedEvent is the hidden delegate field that Visual Basic creates
            ' for the event. When no handler is attached, the response is dropped without building
            ' any args.
            If (Not (Me.getResultsTemp2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getResultsTemp2Completed(Me, New getResultsTemp2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter/getResultsTem" & _
                "p", RequestNamespace:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter", ResponseNamespace:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function getResultsTemp(ByVal userName As String, ByVal password As String, ByVal sku As String) As SimpleReport()
            Dim results() As Object = Me.Invoke("getResultsTemp", New Object() {userName, password, sku})
            ' CType throws InvalidCastException if element 0 is not a SimpleReport array. A
            ' Nothing element comes through as Nothing.
            Return CType(results(0), SimpleReport())
        End Function

        Public Overloads Sub getResultsTempAsync(ByVal userName As String, ByVal password As String, ByVal sku As String)
            Me.getResultsTempAsync(userName, password, sku, Nothing)
        End Sub

        ''' <summary>
        ''' Follows the same pattern as getResultsTemp2Async but uses its own callback field, so
        ''' each operation reports only through its own event.
        ''' </summary>
        Public Overloads Sub getResultsTempAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal userState As Object)
            If (Me.getResultsTempOperationCompleted Is Nothing) Then
                Me.getResultsTempOperationCompleted = AddressOf Me.OngetResultsTempOperationCompleted
            End If
            Me.InvokeAsync("getResultsTemp", New Object() {userName, password, sku}, Me.getResultsTempOperationCompleted, userState)
        End Sub

        Private Sub OngetResultsTempOperationCompleted(ByVal arg As Object)
            If (Not (Me.getResultsTempCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getResultsTempCompleted(Me, New getResultsTempCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter/getCatResults" & _
                "Temp", RequestNamespace:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter", ResponseNamespace:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function getCatResultsTemp(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal dateTaken As String) As CategoryBreakdownReport()
            ' dateTaken is sent unparsed as a string, so any format rules belong to the server.
            Dim results() As Object = Me.Invoke("getCatResultsTemp", New Object() {userName, password, sku, dateTaken})
            Return CType(results(0), CategoryBreakdownReport())
        End Function

        Public Overloads Sub getCatResultsTempAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal dateTaken As String)
            Me.getCatResultsTempAsync(userName, password, sku, dateTaken, Nothing)
        End Sub

        ''' <summary>
        ''' The five-argument form carries userState. The four-argument overload above forwards
        ''' Nothing.
        ''' </summary>
        Public Overloads Sub getCatResultsTempAsync(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal dateTaken As String, ByVal userState As Object)
            If (Me.getCatResultsTempOperationCompleted Is Nothing) Then
                Me.getCatResultsTempOperationCompleted = AddressOf Me.OngetCatResultsTempOperationCompleted
            End If
            Me.InvokeAsync("getCatResultsTemp", New Object() {userName, password, sku, dateTaken}, Me.getCatResultsTempOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Converts the base-class completion data into getCatResultsTempCompletedEventArgs, whose
        ''' Result casts to CategoryBreakdownReport().
        ''' </summary>
        Private Sub OngetCatResultsTempOperationCompleted(ByVal arg As Object)
            If (Not (Me.getCatResultsTempCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCatResultsTempCompleted(Me, New getCatResultsTempCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' compressedSavedTest is written as base64 text inside its element. Because the method is
        ''' Overridable, a derived class can replace the network call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter/submitResult" & _
                "s", RequestNamespace:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter", ResponseNamespace:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Overridable Function submitResults(ByVal userName As String, ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal compressedSavedTest As Byte()) As Integer
            Dim results() As Object = Me.Invoke("submitResults", New Object() {userName, password, compressedSavedTest})
            ' Element 0 is the boxed Integer return value, unboxed here.
            Return CType(results(0), Integer)
        End Function

        Public Overloads Sub submitResultsAsync(ByVal userName As String, ByVal password As String, ByVal compressedSavedTest As Byte())
            Me.submitResultsAsync(userName, password, compressedSavedTest, Nothing)
        End Sub

        ''' <summary>
        ''' Same lazy callback setup as the other operations. The byte array is serialized only when
        ''' InvokeAsync sends the request.
        ''' </summary>
        Public Overloads Sub submitResultsAsync(ByVal userName As String, ByVal password As String, ByVal compressedSavedTest As Byte(), ByVal userState As Object)
            If (Me.submitResultsOperationCompleted Is Nothing) Then
                Me.submitResultsOperationCompleted = AddressOf Me.OnsubmitResultsOperationCompleted
            End If
            Me.InvokeAsync("submitResults", New Object() {userName, password, compressedSavedTest}, Me.submitResultsOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Hands the result to submitResultsCompletedEventArgs, which unboxes the Integer only when
        ''' Result is read.
        ''' </summary>
        Private Sub OnsubmitResultsOperationCompleted(ByVal arg As Object)
            If (Not (Me.submitResultsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent submitResultsCompleted(Me, New submitResultsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Cancels only the pending call started with this same userState. Its completion event
        ''' then reports Cancelled as True, and reading Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Decides "local" from the host name and port only.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL counts as not local.
            If ((url Is Nothing) _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Throws UriFormatException for a relative or malformed URL. That exception reaches
            ' whoever called the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024) _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    ''' <summary>
    ''' Per-category row returned by getCatResultsTemp. XmlSerializer maps the public properties to
    ''' elements in the service namespace. Nothing here checks that the correct and incorrect counts
    ''' add up to NumberOfQuestions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter")> _
    Public Class CategoryBreakdownReport

        Private catTextField As String

        ''' <summary>
        ''' CatGrade is kept as text exactly as the server sends it.
        ''' </summary>
        Private catGradeField As String

        Private numberOfQuestionsField As Integer

        Private numberOfQuestionsIncorrectField As Integer

        Private numberOfQuestionsCorrectField As Integer

        Public Property CatText() As String
            Get
                Return Me.catTextField
            End Get
            Set(ByVal value As String)
                Me.catTextField = value
            End Set
        End Property

        Public Property CatGrade() As String
            Get
                Return Me.catGradeField
            End Get
            Set(ByVal value As String)
                Me.catGradeField = value
            End Set
        End Property

        Public Property NumberOfQuestions() As Integer
            Get
                Return Me.numberOfQuestionsField
            End Get
            Set(ByVal value As Integer)
                Me.numberOfQuestionsField = value
            End Set
        End Property

        Public Property NumberOfQuestionsIncorrect() As Integer
            Get
                Return Me.numberOfQuestionsIncorrectField
            End Get
            Set(ByVal value As Integer)
                Me.numberOfQuestionsIncorrectField = value
            End Set
        End Property

        Public Property NumberOfQuestionsCorrect() As Integer
            Get
                Return Me.numberOfQuestionsCorrectField
            End Get
            Set(ByVal value As Integer)
                Me.numberOfQuestionsCorrectField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Summary row returned by getResultsTemp, filled by the XML serializer through its public
    ''' properties. As in CategoryBreakdownReport, the counts are stored as received with no
    ''' cross-checks.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"), _
     System.SerializableAttribute(), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://api.examprep.example/StandAloneTestEngineServices/ResultsSubmitter")> _
    Public Class SimpleReport

        Private finalGradeField As String

        Private numberOfQuestionsTakenField As Integer

        Private numberOfQuestionsIncorrectField As Integer

        Private numberOfQuestionsCorrectField As Integer

        ''' <summary>
        ''' Kept as a string with no date parsing, so the format depends on the server.
        ''' </summary>
        Private dateSubmittedField As String

        Public Property FinalGrade() As String
            Get
                Return Me.finalGradeField
            End Get
            Set(ByVal value As String)
                Me.finalGradeField = value
            End Set
        End Property

        Public Property NumberOfQuestionsTaken() As Integer
            Get
                Return Me.numberOfQuestionsTakenField
            End Get
            Set(ByVal value As Integer)
                Me.numberOfQuestionsTakenField = value
            End Set
        End Property

        Public Property NumberOfQuestionsIncorrect() As Integer
            Get
                Return Me.numberOfQuestionsIncorrectField
            End Get
            Set(ByVal value As Integer)
                Me.numberOfQuestionsIncorrectField = value
            End Set
        End Property

        Public Property NumberOfQuestionsCorrect() As Integer
            Get
                Return Me.numberOfQuestionsCorrectField
            End Get
            Set(ByVal value As Integer)
                Me.numberOfQuestionsCorrectField = value
            End Set
        End Property

        Public Property DateSubmitted() As String
            Get
                Return Me.dateSubmittedField
            End Get
            Set(ByVal value As String)
                Me.dateSubmittedField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Carries the raw out-value array of an asynchronous getResultsTemp2 call, together with its
    ''' error, cancel state and userState.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class getResultsTemp2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly, namely the proxy's completion handlers, builds
        ''' these args.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Object()
            Get
                ' Throws a TargetInvocationException wrapping Error if the call failed, or an
                ' InvalidOperationException if it was cancelled. Handlers should therefore check
                ' Error and Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Object())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for getResultsTemp. It holds the untyped array until Result is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class getResultsTempCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As SimpleReport()
            Get
                ' Same rule as the other Result properties: a failed or cancelled call throws here
                ' rather than returning Nothing.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),SimpleReport())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for getCatResultsTemp, built only by OngetCatResultsTempOperationCompleted.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class getCatResultsTempCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As CategoryBreakdownReport()
            Get
                Me.RaiseExceptionIfNecessary
                ' Element 0 must be a CategoryBreakdownReport array, or CType throws
                ' InvalidCastException.
                Return CType(Me.results(0),CategoryBreakdownReport())
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion data for submitResults. Its Result is the Integer the service returned.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class submitResultsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Integer
            Get
                ' Checked first so that a failed or cancelled submission never reaches the
                ' unboxing below.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

End Namespace
