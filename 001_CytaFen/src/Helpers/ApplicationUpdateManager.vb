' Defines the XML-serializable release-note types and the event-argument classes that return
' results from asynchronous web-service calls to their completion handlers. WhatsNewItem holds a
' version, id, date and message, and it can nest more items in its BugFixes and Features arrays.
' The two subclasses add a parent id. Each CompletedEventArgs class keeps the results array given
' to its Friend constructor, along with the error, the cancel flag and the user state. Its Result
' property rethrows any stored failure before it converts the array's first element to the
' declared type, so handlers should check Error and Cancelled before reading Result. The imported
' namespace supplies FileAccessErrorCodes.
Imports Selnero.Shared.FileTransfer

Namespace Helpers

    ''' <summary>
    ''' The XmlInclude attributes tell XmlSerializer about the two derived types. This lets a
    ''' WhatsNewBugFixItem or WhatsNewFeatureItem sit in a member declared as WhatsNewItem, such as
    ''' an element of BugFixes or Features. Without them, serializing a derived instance through a
    ''' base-typed member throws InvalidOperationException. A new subclass placed in these arrays
    ''' needs its own XmlInclude here.
    ''' </summary>
    <System.Serializable(), _
     System.Xml.Serialization.XmlInclude(GetType(WhatsNewBugFixItem)), _
     System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
     System.ComponentModel.DesignerCategory("code"), _
     System.Xml.Serialization.XmlType([Namespace]:="http://services.example/StandAloneTestEngineServices/Helpers"), _
     System.Xml.Serialization.XmlInclude(GetType(WhatsNewFeatureItem))> _
    Public Class WhatsNewItem

        ''' <summary>
        ''' Each backing field is read and written only through its matching property, with no
        ''' validation or conversion. A value assigned is the exact value serialized.
        ''' </summary>
        Private versionField As String
        ''' <summary>
        ''' A Long that defaults to 0 until it is set, so an item that was never assigned an id
        ''' reads as 0.
        ''' </summary>
        Private whatsNewItemIdField As Long
        ''' <summary>
        ''' A Date field, so an unset value is Date.MinValue rather than Nothing, and it is
        ''' serialized as that value.
        ''' </summary>
        Private theDateField As Date
        Private messageField As String
        ''' <summary>
        ''' Typed as arrays of the base class, so both arrays can hold WhatsNewItem or either
        ''' subclass. Both are Nothing until assigned, so code that walks them must handle Nothing
        ''' as well as an empty array.
        ''' </summary>
        Private bugFixesField() As WhatsNewItem
        Private featuresField() As WhatsNewItem

        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to create instances while
        ''' deserializing. Removing it, or adding only constructors that take parameters, breaks
        ''' deserialization of this type.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            MyBase.New()
        End Sub

        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set(ByVal value As String)
                Me.versionField = value
            End Set
        End Property

        Public Property WhatsNewItemId() As Long
            Get
                Return Me.whatsNewItemIdField
            End Get
            Set(ByVal value As Long)
                Me.whatsNewItemIdField = value
            End Set
        End Property

        Public Property TheDate() As Date
            Get
                Return Me.theDateField
            End Get
            Set(ByVal value As Date)
                Me.theDateField = value
            End Set
        End Property

        Public Property Message() As String
            Get
                Return Me.messageField
            End Get
            Set(ByVal value As String)
                Me.messageField = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the stored array reference itself. A caller that changes an element
        ''' changes this item's data too.
        ''' </summary>
        Public Property BugFixes() As WhatsNewItem()
            Get
                Return Me.bugFixesField
            End Get
            Set(ByVal value As WhatsNewItem())
                Me.bugFixesField = value
            End Set
        End Property

        ''' <summary>
        ''' Holds nested items the same way BugFixes does: the array is stored and returned as
        ''' given, and nothing here checks the runtime type of its elements.
        ''' </summary>
        Public Property Features() As WhatsNewItem()
            Get
                Return Me.featuresField
            End Get
            Set(ByVal value As WhatsNewItem())
                Me.featuresField = value
            End Set
        End Property
    End Class

    <System.Serializable(), _
     System.Diagnostics.DebuggerStepThrough(), _
     System.Xml.Serialization.XmlType([Namespace]:="http://services.example/StandAloneTestEngineServices/Helpers"), _
     System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
     System.ComponentModel.DesignerCategory("code")> _
    Public Class WhatsNewFeatureItem
        Inherits WhatsNewItem

        ''' <summary>
        ''' Stored as given. Nothing in this class ties the value to any existing item's
        ''' WhatsNewItemId, and it reads as 0 when unset.
        ''' </summary>
        Private parentWhatsNewItemIdField As Long

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            MyBase.New()
        End Sub

        Public Property ParentWhatsNewItemId() As Long
            Get
                Return Me.parentWhatsNewItemIdField
            End Get
            Set(ByVal value As Long)
                Me.parentWhatsNewItemIdField = value
            End Set
        End Property
    End Class

    <System.Serializable(), _
     System.ComponentModel.DesignerCategory("code"), _
     System.Xml.Serialization.XmlType([Namespace]:="http://services.example/StandAloneTestEngineServices/Helpers"), _
     System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.0.30319.1015"), _
     System.Diagnostics.DebuggerStepThrough()> _
    Public Class WhatsNewBugFixItem
        Inherits WhatsNewItem

        Private parentWhatsNewItemIdField As Long

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            MyBase.New()
        End Sub

        Public Property ParentWhatsNewItemId() As Long
            Get
                Return Me.parentWhatsNewItemIdField
            End Get
            Set(ByVal value As Long)
                Me.parentWhatsNewItemIdField = value
            End Set
        End Property
    End Class

    <System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThrough()> _
    Public Class getShoppingCartLinkForOldProductIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' The raw results array from the asynchronous call. Result reads only element 0, the
        ''' call's return value.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly can create these arguments. The base constructor
        ''' stores the exception, cancel flag and user state that RaiseExceptionIfNecessary checks
        ''' later.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' If Error is set, this throws a TargetInvocationException that wraps it. If the
                ' call was cancelled, it throws InvalidOperationException. The conversion below
                ' runs only for a completed call.
                Me.RaiseExceptionIfNecessary()
                Return CStr(Me.results(0))
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThrough(), _
     System.ComponentModel.DesignerCategory("code")> _
    Public Class getUpdateTestSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Read only after RaiseExceptionIfNecessary passes. CLng converts a boxed numeric value,
        ''' so a boxed Integer 512 returns 512L, and a Nothing element returns 0.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary()
                Return CLng(Me.results(0))
            End Get
        End Property
    End Class

    <System.ComponentModel.DesignerCategory("code"), _
     System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")> _
    Public Class getUpdateCompressedTestSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Works like the uncompressed size arguments above and differs only in which call
        ''' completes it. Result converts element 0 with CLng.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary()
                Return CLng(Me.results(0))
            End Get
        End Property
    End Class

    <System.ComponentModel.DesignerCategory("code"), _
     System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")> _
    Public Class isApplicationUpdateRequiredCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' CBool turns a Nothing element into False. A handler cannot tell "no update required"
        ''' apart from a missing value once the call succeeded.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CBool(Me.results(0))
            End Get
        End Property
    End Class

    <System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThrough()> _
    Public Class isPlatformUpdateNeededCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Same pattern as the application-update check: errors are raised first, then element 0 is
        ''' converted with CBool.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CBool(Me.results(0))
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThrough(), _
     System.ComponentModel.DesignerCategory("code")> _
    Public Class getRetrieveTestSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Follows the same rethrow-then-CLng sequence as the other size results.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary()
                Return CLng(Me.results(0))
            End Get
        End Property
    End Class

    <System.Diagnostics.DebuggerStepThrough(), _
     System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")> _
    Public Class getRetrieveCompressedTestSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Result converts element 0 with CLng once the base class confirms the call completed
        ''' without error or cancellation.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary()
                Return CLng(Me.results(0))
            End Get
        End Property
    End Class

    <System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThrough()> _
    Public Class getApplicationPackageSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Returns a Long size taken from element 0, after RaiseExceptionIfNecessary rethrows any
        ''' stored error or cancellation.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary()
                Return CLng(Me.results(0))
            End Get
        End Property
    End Class

    <System.Diagnostics.DebuggerStepThrough(), _
     System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")> _
    Public Class getNetsimx7ApplicationPackageSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Follows the same pattern as the other package-size arguments, with a Long result taken
        ''' from element 0.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary()
                Return CLng(Me.results(0))
            End Get
        End Property
    End Class

    <System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1"), _
     System.Diagnostics.DebuggerStepThrough()> _
    Public Class testProxySettingsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Result is False when element 0 is Nothing, because CBool converts Nothing to False.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CBool(Me.results(0))
            End Get
        End Property
    End Class

    <System.Diagnostics.DebuggerStepThrough(), _
     System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")> _
    Public Class getApplicationUpdateErrorCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' CInt first takes the element's integer value, then CType maps it onto
        ''' FileAccessErrorCodes. For example, a boxed 3 becomes the enum member whose value is 3.
        ''' An integer with no named member still converts without error and comes back as an
        ''' unnamed enum value.
        ''' </summary>
        Public ReadOnly Property Result() As FileAccessErrorCodes
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(CInt(Me.results(0)), FileAccessErrorCodes)
            End Get
        End Property
    End Class

    <System.Diagnostics.DebuggerStepThrough(), _
     System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")> _
    Public Class getApplicationUpdateErrorCodeAsIntegerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Gives the same code as a plain Integer with no enum mapping, through CInt on element 0.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                Return CInt(Me.results(0))
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1"), _
     System.ComponentModel.DesignerCategory("code"), _
     System.Diagnostics.DebuggerStepThrough()> _
    Public Class getWhatsNewAllCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' CType here is a reference cast. A Nothing element comes back as Nothing. Because arrays
        ''' are covariant, a WhatsNewFeatureItem() array also passes, while any other type throws
        ''' InvalidCastException.
        ''' </summary>
        Public ReadOnly Property Result() As WhatsNewItem()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), WhatsNewItem())
            End Get
        End Property
    End Class

    <System.ComponentModel.DesignerCategory("code"), _
     System.Diagnostics.DebuggerStepThrough(), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")> _
    Public Class getWhatsNewCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Does exactly what the all-items version does. Any narrowing of which items come back
        ''' happens in the web service, not in this class.
        ''' </summary>
        Public ReadOnly Property Result() As WhatsNewItem()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), WhatsNewItem())
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1"), _
     System.ComponentModel.DesignerCategory("code"), _
     System.Diagnostics.DebuggerStepThrough()> _
    Public Class getApplicationUpdateSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Returns the Long size from element 0 through CLng, once the base class has rethrown any
        ''' failure.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary()
                Return CLng(Me.results(0))
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1"), _
     System.ComponentModel.DesignerCategory("code"), _
     System.Diagnostics.DebuggerStepThrough()> _
    Public Class getSupportFilesSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Follows the same rethrow-then-convert sequence as the other SOAP message size results.
        ''' </summary>
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary()
                Return CLng(Me.results(0))
            End Get
        End Property
    End Class

    <System.Diagnostics.DebuggerStepThrough(), _
     System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.0.30319.1")> _
    Public Class getForumURLByVendorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Returns element 0 through CStr, after RaiseExceptionIfNecessary has rethrown any error
        ''' or cancellation from the call.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary()
                Return CStr(Me.results(0))
            End Get
        End Property
    End Class
End Namespace
