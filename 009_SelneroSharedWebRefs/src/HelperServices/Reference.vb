' Defines the XML-serializable records and asynchronous-completion wrappers used by a SOAP client
' of a helper web service. WhatsNewItem and its two subclasses are plain data holders; an item can
' hold further items in its BugFixes and Features arrays, so release notes arrive as a tree. Each
' CompletedEventArgs class takes the object array an asynchronous call finished with, along with
' its error, cancellation flag and caller state, and exposes element 0 as a typed Result. Reading
' Result rethrows any failure first, so a completion handler that wants no exception must test
' Error and Cancelled before reading it.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace HelperServices
    
    ''' <summary>
    ''' The two XmlInclude entries let XmlSerializer write and read WhatsNewFeatureItem and
    ''' WhatsNewBugFixItem, marked with xsi:type, anywhere a WhatsNewItem is declared, including
    ''' inside BugFixes and Features. Without them, serializing an array that holds a subclass
    ''' instance fails with InvalidOperationException. DebuggerStepThrough makes the debugger step
    ''' over the property bodies below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/Helpers"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WhatsNewFeatureItem)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WhatsNewBugFixItem))>  _
    Public Class WhatsNewItem
        
        ''' <summary>
        ''' Kept as text; nothing here parses or compares versions, so ordering by version is left
        ''' to callers.
        ''' </summary>
        Private versionField As String
        
        ''' <summary>
        ''' When the element is absent from the XML, this keeps the Long default of 0, so a zero id
        ''' can mean either "not sent" or a real id of 0.
        ''' </summary>
        Private whatsNewItemIdField As Long
        
        ''' <summary>
        ''' Falls back to Date.MinValue when no date element is read, which is the value to test for
        ''' rather than Nothing.
        ''' </summary>
        Private theDateField As Date
        
        Private messageField As String
        
        ''' <summary>
        ''' Typed as the base class so the array can hold either subclass, or plain items. It stays
        ''' Nothing when no BugFixes element is received, so callers should check before iterating.
        ''' </summary>
        Private bugFixesField() As WhatsNewItem
        
        ''' <summary>
        ''' Same rules as bugFixesField: it may be Nothing, and its elements may be any WhatsNewItem
        ''' subclass.
        ''' </summary>
        Private featuresField() As WhatsNewItem
        
        ''' <summary>
        ''' Element names on the wire come from these public property names because no XmlElement
        ''' attribute renames them, so renaming a property changes the XML the serializer expects.
        ''' </summary>
        Public Property Version() As String
            Get
                Return Me.versionField
            End Get
            Set
                Me.versionField = value
            End Set
        End Property
        
        Public Property WhatsNewItemId() As Long
            Get
                Return Me.whatsNewItemIdField
            End Get
            Set
                Me.whatsNewItemIdField = value
            End Set
        End Property
        
        Public Property TheDate() As Date
            Get
                Return Me.theDateField
            End Get
            Set
                Me.theDateField = value
            End Set
        End Property
        
        Public Property Message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The setter stores the caller's array reference, not a copy, so later writes to that
        ''' array show through this item.
        ''' </summary>
        Public Property BugFixes() As WhatsNewItem()
            Get
                Return Me.bugFixesField
            End Get
            Set
                Me.bugFixesField = value
            End Set
        End Property
        
        Public Property Features() As WhatsNewItem()
            Get
                Return Me.featuresField
            End Get
            Set
                Me.featuresField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Sits in the same XML namespace as the base class; this is what lets the xsi:type marker from
    ''' the base class's XmlInclude resolve to this class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/Helpers")>  _
    Public Class WhatsNewFeatureItem
        Inherits WhatsNewItem
        
        ''' <summary>
        ''' Carried as received. Nothing in this class checks it against any item's WhatsNewItemId
        ''' or against the array it sits in.
        ''' </summary>
        Private parentWhatsNewItemIdField As Long
        
        Public Property ParentWhatsNewItemId() As Long
            Get
                Return Me.parentWhatsNewItemIdField
            End Get
            Set
                Me.parentWhatsNewItemIdField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Declares its own ParentWhatsNewItemId instead of sharing one with WhatsNewFeatureItem, so
    ''' code must test each subclass separately. For example, TryCast of a WhatsNewBugFixItem to
    ''' WhatsNewFeatureItem gives Nothing, and its parent id is never read that way.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/Helpers")>  _
    Public Class WhatsNewBugFixItem
        Inherits WhatsNewItem
        
        Private parentWhatsNewItemIdField As Long
        
        Public Property ParentWhatsNewItemId() As Long
            Get
                Return Me.parentWhatsNewItemIdField
            End Get
            Set
                Me.parentWhatsNewItemIdField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Every CompletedEventArgs class below follows this pattern. The Friend constructor limits
    ''' creation to code in this assembly, and only Result's type and the cast differ from class to
    ''' class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getShoppingCartLinkForOldProductIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds every value the completed call returned; only index 0 is ever read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class keeps the exception, cancellation flag and user state, and these feed
            ' Error, Cancelled, UserState and the check in Result.
            MyBase.New(exception, cancelled, userState)
            ' Stores the array reference as given; it is not copied.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws InvalidOperationException if the call was cancelled, or
                ' TargetInvocationException wrapping Error if it failed. It runs before results is
                ' indexed, so a failed call never reaches the index.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element casts to a Nothing String, so callers should handle a missing
                ' link as Nothing, not as an empty string.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getUpdateTestSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same layout as above; element 0 is converted to Long on read.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' With Option Strict Off, CType on an Object goes through the runtime conversion
                ' helpers. A boxed Long or Integer converts, a numeric string such as "42" gives
                ' 42, a non-numeric string throws InvalidCastException, and Nothing gives 0.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getUpdateCompressedTestSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Because Nothing becomes 0 here, a missing size cannot be told apart from a real
                ' size of zero.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class isApplicationUpdateRequiredCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Nothing converts to False and the string "True" to True, so an absent answer
                ' reads as "no update required".
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class isPlatformUpdateNeededCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Converted the same way as above; only the call whose completion fills results
                ' differs.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getRetrieveTestSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Result can be read many times; each read repeats the failure check and the
                ' conversion, and nothing is cached.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getRetrieveCompressedTestSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Converted like the other Long results; a value outside the Long range throws
                ' OverflowException during the conversion.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getApplicationPackageSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Each read converts element 0 again rather than returning a stored Long.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getNetsimx7ApplicationPackageSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Same Long conversion; the class name alone decides which completed call it
                ' belongs to.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class testProxySettingsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' A boxed Boolean comes back as is; a numeric value converts, 0 to False and any
                ' other number such as 1 to True.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getApplicationUpdateErrorCodeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As FileAccessErrorCodes
            Get
                Me.RaiseExceptionIfNecessary
                ' Element 0 is cast to FileAccessErrorCodes; this class does not check that the
                ' value is one of that type's defined members.
                Return CType(Me.results(0),FileAccessErrorCodes)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getApplicationUpdateErrorCodeAsIntegerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' A boxed Long beyond the Integer range, such as 3000000000, makes this conversion
                ' throw OverflowException, not wrap.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getWhatsNewAllCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As WhatsNewItem()
            Get
                Me.RaiseExceptionIfNecessary
                ' A reference cast on the array: Nothing passes through as Nothing, and elements
                ' keep their runtime types, so callers can TryCast each one to WhatsNewFeatureItem
                ' or WhatsNewBugFixItem.
                Return CType(Me.results(0),WhatsNewItem())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getWhatsNewCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As WhatsNewItem()
            Get
                Me.RaiseExceptionIfNecessary
                ' Same shape as getWhatsNewAllCompletedEventArgs; only which call fills results
                ' differs, and the returned array is handed over without a copy.
                Return CType(Me.results(0),WhatsNewItem())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getApplicationUpdateSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Uses the same Long conversion, with Nothing read as 0.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getSupportFilesSOAPMessageSizeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Long
            Get
                Me.RaiseExceptionIfNecessary
                ' Uses the same Long conversion and failure check as the other size results.
                Return CType(Me.results(0),Long)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getForumURLByVendorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns element 0 as a String with no trimming or validation; Nothing stays
                ' Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
End Namespace
