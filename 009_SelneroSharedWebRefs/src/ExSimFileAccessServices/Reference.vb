Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace ExSimFileAccessServices
    
    ''' <summary>
    ''' Reply to a download request: a status, the package file name, hash and size, the Url to
    ''' fetch it from and a per-file manifest. Edits here are lost when the web reference is
    ''' regenerated.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18060"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.selnero.com/ExSimFileAccess/")>  _
    Public Class DownloadPackageInfo
        
        ''' <summary>
        ''' XmlSerializer throws if the reply carries a status name that DownloadStatusCodes does
        ''' not define. A status added on the service side then makes the whole reply fail to
        ''' deserialize.
        ''' </summary>
        Private statusField As DownloadStatusCodes
        
        ''' <summary>
        ''' Filled by XmlSerializer through the FileName property, and nothing here checks it, so it
        ''' stays Nothing when the reply leaves the element out.
        ''' </summary>
        Private fileNameField As String
        
        ''' <summary>
        ''' Kept as the text received. The class never computes or compares it, so checking it
        ''' against downloaded bytes is left to whoever reads it.
        ''' </summary>
        Private fileHashField As String
        
        ''' <summary>
        ''' Long holds sizes above Int32.MaxValue (2,147,483,647). For example, a 3 GB package is
        ''' 3,221,225,472 bytes.
        ''' </summary>
        Private fileSizeInBytesField As Long
        
        ''' <summary>
        ''' Held as a plain String with no parsing, so a malformed address only shows up when
        ''' something tries to use it.
        ''' </summary>
        Private urlField As String
        
        ''' <summary>
        ''' This is Nothing when the reply has no manifest element. It is an empty array only when
        ''' the element is present but empty, so check for both before iterating.
        ''' </summary>
        Private fileFolderManifestField() As SelneroFileInfo
        
        ''' <summary>
        ''' If the reply omits the status element, the field keeps its default: the
        ''' DownloadStatusCodes member whose underlying value is zero. That cannot be told apart
        ''' from a reply that sent that member.
        ''' </summary>
        Public Property Status() As DownloadStatusCodes
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
            End Set
        End Property
        
        Public Property FileName() As String
            Get
                Return Me.fileNameField
            End Get
            Set
                Me.fileNameField = value
            End Set
        End Property
        
        Public Property FileHash() As String
            Get
                Return Me.fileHashField
            End Get
            Set
                Me.fileHashField = value
            End Set
        End Property
        
        ''' <summary>
        ''' A missing size element leaves this at 0, the same value a truly empty package would
        ''' report.
        ''' </summary>
        Public Property FileSizeInBytes() As Long
            Get
                Return Me.fileSizeInBytesField
            End Get
            Set
                Me.fileSizeInBytesField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Whatever string the reply carried comes back unchanged, including an empty or relative
        ''' value.
        ''' </summary>
        Public Property Url() As String
            Get
                Return Me.urlField
            End Get
            Set
                Me.urlField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The getter hands out the stored array itself, and the setter keeps the caller's array.
        ''' Changing elements through either reference therefore changes this object too.
        ''' </summary>
        Public Property FileFolderManifest() As SelneroFileInfo()
            Get
                Return Me.fileFolderManifestField
            End Get
            Set
                Me.fileFolderManifestField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' One manifest entry, a file name paired with its hash, both plain strings filled from the
    ''' reply. DownloadPackageInfo.FileFolderManifest holds an array of these.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18060"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.selnero.com/ExSimFileAccess/")>  _
    Public Class SelneroFileInfo
        
        ''' <summary>
        ''' Nothing if the entry's name element is missing. No path or character check is made here.
        ''' </summary>
        Private fileNameField As String
        
        Private fileHashField As String
        
        Public Property FileName() As String
            Get
                Return Me.fileNameField
            End Get
            Set
                Me.fileNameField = value
            End Set
        End Property
        
        Public Property FileHash() As String
            Get
                Return Me.fileHashField
            End Get
            Set
                Me.fileHashField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries a user name and password as two plain string properties with no validation.
    ''' XmlSerializer writes each set value into the message and leaves out an element whose
    ''' property is Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.18060"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.selnero.com/ExSimFileAccess/")>  _
    Public Class SelneroCredentials
        
        Private userNameField As String
        
        Private passwordField As String
        
        ''' <summary>
        ''' XmlSerializer reads and writes through this public property, not the private field, so
        ''' any logic added to Get or Set also runs during serialization.
        ''' </summary>
        Public Property UserName() As String
            Get
                Return Me.userNameField
            End Get
            Set
                Me.userNameField = value
            End Set
        End Property
        
        Public Property Password() As String
            Get
                Return Me.passwordField
            End Get
            Set
                Me.passwordField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes a finished asynchronous TestingEqu call. The base class supplies Error, Cancelled
    ''' and UserState, and this class adds the typed Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestingEquCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Decoded reply values in the order the web method returned them. Only element 0 is ever
        ''' read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend limits construction to this assembly. The results array is stored as given, with
        ''' the return value first.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Passing these to the base constructor is what lets RaiseExceptionIfNecessary later
            ' rethrow the failure or report the cancellation.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                ' RaiseExceptionIfNecessary throws when the call failed or was cancelled, so
                ' Result should only be read after checking Error and Cancelled.
                Me.RaiseExceptionIfNecessary
                ' results(0) holds the web method's return value. CType turns a Nothing element
                ' into False, so a missing value reads the same as a false reply.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as TestingEquCompletedEventArgs, but Result is a DownloadPackageInfo. The other
    ''' completed-event classes below repeat this pattern and differ only in the type Result casts
    ''' to.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestAsBytesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array reference is kept, not copied, so later changes to it by its creator show
            ' through Result.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As DownloadPackageInfo
            Get
                ' On a failed call this throws a TargetInvocationException wrapping Error, and on
                ' a cancelled one an InvalidOperationException, before results is touched.
                Me.RaiseExceptionIfNecessary
                ' The object deserialized from the response is returned on every read, not copied.
                ' Changes made through it are seen by every later reader of Result.
                Return CType(Me.results(0),DownloadPackageInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Describes a finished asynchronous TestAsBytesWithCompressed call. Result can be Nothing, so
    ''' null-check it before reading its properties.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestAsBytesWithCompressedCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As DownloadPackageInfo
            Get
                Me.RaiseExceptionIfNecessary
                ' CType to a class passes Nothing through as Nothing, so a reply with no package
                ' object yields Nothing rather than an exception. An element of any other type
                ' throws InvalidCastException.
                Return CType(Me.results(0),DownloadPackageInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Result uses the same DownloadPackageInfo reply type as the package requests, so code that
    ''' reads one of those replies can read this one too.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TestAsObjsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As DownloadPackageInfo
            Get
                Me.RaiseExceptionIfNecessary
                ' With Cancelled true this line is never reached, because the check above throws
                ' first.
                Return CType(Me.results(0),DownloadPackageInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for an asynchronous RequestExamDownloadPackage call. Read Error and
    ''' Cancelled first, since Result throws in either case.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RequestExamDownloadPackageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As DownloadPackageInfo
            Get
                Me.RaiseExceptionIfNecessary
                ' Every read repeats the failure check and the cast, and nothing is cached, so
                ' reading Result twice returns the same object both times.
                Return CType(Me.results(0),DownloadPackageInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for an asynchronous RequestSupportFilesDownloadPackage call, with a
    ''' DownloadPackageInfo reply.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RequestSupportFilesDownloadPackageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As DownloadPackageInfo
            Get
                Me.RaiseExceptionIfNecessary
                ' Element 0 is the only one read, so an empty results array throws
                ' IndexOutOfRangeException here instead of returning Nothing.
                Return CType(Me.results(0),DownloadPackageInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for an asynchronous RequestNSXDownloadPackage call. UserState from the base
    ''' class is how a handler can tell overlapping calls apart.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RequestNSXDownloadPackageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As DownloadPackageInfo
            Get
                Me.RaiseExceptionIfNecessary
                ' The object returned is the one held in results, so two handlers reading Result
                ' share a single DownloadPackageInfo.
                Return CType(Me.results(0),DownloadPackageInfo)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for an asynchronous CleanupPackage call. Unlike the package requests, its
    ''' Result is a Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CleanupPackageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' As with TestingEquCompletedEventArgs, a Nothing element reads as False, so check Error
        ''' and Cancelled before trusting the value.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' A Boolean element passes through as is. An element holding a string such as
                ' "true" is converted by CType rather than rejected.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for an asynchronous RequestApplicationUpdateDownloadPackage call, again
    ''' returning a DownloadPackageInfo.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.17929"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RequestApplicationUpdateDownloadPackageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As DownloadPackageInfo
            Get
                ' The check here follows the same order as every other Result: failure and
                ' cancellation are raised before the reply is cast.
                Me.RaiseExceptionIfNecessary
                ' As in the other package classes, a Nothing element comes back as Nothing, and a
                ' value of another type throws InvalidCastException.
                Return CType(Me.results(0),DownloadPackageInfo)
            End Get
        End Property
    End Class
    
End Namespace
