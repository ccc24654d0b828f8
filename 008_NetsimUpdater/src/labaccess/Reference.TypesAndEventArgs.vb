' Defines the data shapes that a lab-access web service exchanges, plus the event-argument classes
' that carry the results of its asynchronous calls. Product, LabPack, Section and Lab nest through
' array properties: a product holds lab packs, each pack holds sections, and each section holds
' labs. XmlSerializer maps every one of these classes to an XML type in one shared namespace. Each
' completed-event class wraps the raw object array from an asynchronous call, together with the
' error, the cancellation flag and the caller state. Reading Result first rethrows any failure and
' only then casts element zero to the declared type.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace labaccess

    ''' <summary>
    ''' This is the top of the hierarchy. XmlType gives no TypeName, so the class name is used as
    ''' the XML type name, and renaming the class or changing the namespace changes what the
    ''' serializer matches.
    ''' </summary>
    <Serializable>  _
    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")>  _
    <XmlType(Namespace:="http://services.selnero.com/netsim9services/")>  _
    Public Class Product

        Private skuField As String

        ''' <summary>
        ''' This field stays Nothing until it is set, so code that walks the packs must check for
        ''' Nothing before looping.
        ''' </summary>
        Private labPacksField() As LabPack

        Public Property Sku() As String
            Get
                Return Me.skuField
            End Get
            Set
                Me.skuField = value
            End Set
        End Property

        ''' <summary>
        ''' The getter hands back the stored array itself, not a copy, so editing an element through
        ''' it changes this Product's contents.
        ''' </summary>
        Public Property LabPacks() As LabPack()
            Get
                Return Me.labPacksField
            End Get
            Set
                Me.labPacksField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' This is the middle level of the hierarchy and shares the XML namespace with Product and the
    ''' other types, so nested elements resolve under one namespace.
    ''' </summary>
    <Serializable>  _
    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")>  _
    <XmlType(Namespace:="http://services.selnero.com/netsim9services/")>  _
    Public Class LabPack

        Private nameField As String

        Private sectionsField() As Section

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property

        ''' <summary>
        ''' Like the other array properties, this one exposes the live array and is Nothing until
        ''' assigned.
        ''' </summary>
        Public Property Sections() As Section()
            Get
                Return Me.sectionsField
            End Get
            Set
                Me.sectionsField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A Section groups labs under a name and sits between LabPack and Lab in the nesting.
    ''' </summary>
    <Serializable>  _
    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")>  _
    <XmlType(Namespace:="http://services.selnero.com/netsim9services/")>  _
    Public Class Section

        Private nameField As String

        ''' <summary>
        ''' This field is Nothing until set, and the serializer fills it only when labs are present.
        ''' </summary>
        Private labsField() As Lab

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property

        Public Property Labs() As Lab()
            Get
                Return Me.labsField
            End Get
            Set
                Me.labsField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Lab is the leaf type; it holds only strings and has no further nesting.
    ''' </summary>
    <Serializable>  _
    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Xml", "4.0.30319.1015")>  _
    <XmlType(Namespace:="http://services.selnero.com/netsim9services/")>  _
    Public Class Lab

        Private nameField As String

        Private descriptionField As String

        Private guidField As String

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property

        ''' <summary>
        ''' The value is kept as a String rather than a System.Guid, so assignment accepts any text
        ''' and nothing here parses or checks its format.
        ''' </summary>
        Public Property Guid() As String
            Get
                Return Me.guidField
            End Get
            Set
                Me.guidField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Each completed-event class below follows this pattern and differs only in the type that
    ''' Result casts to.
    ''' </summary>
    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class RetrieveEcommerceSkusCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        ''' <summary>
        ''' This array holds the call's outputs in order, with the return value at index 0. It is
        ''' stored as passed in, not copied.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Being Friend, the constructor can only be called from this assembly. The error,
        ''' cancellation flag and state go to the base class, which exposes them as Error, Cancelled
        ''' and UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String()
            Get
                ' If the call was cancelled, this throws InvalidOperationException; if Error is
                ' set, it throws TargetInvocationException wrapping that error. The check runs
                ' before the array is read, which matters because the array may be empty or
                ' Nothing after a failure.
                Me.RaiseExceptionIfNecessary
                ' The cast passes Nothing through unchanged, and it throws InvalidCastException if
                ' element 0 holds anything other than a String array.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class

    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class RetrieveLabPacksCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' The constructor has the same shape as the others, so the code that raises these events
        ''' can build every one of these classes the same way.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String()
            Get
                ' Result must be read only after checking Error or Cancelled, or in a Try block,
                ' because this getter throws on failure.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class

    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class RetrieveLabPackListCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class

    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class RetrieveLabPackCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Here the return value is raw bytes rather than text, so Result casts element 0 to a Byte
        ''' array.
        ''' </summary>
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class

    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class GetLabPackHashCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' The bytes returned by this cast are the array the call produced, not a copy, so callers
        ''' that modify them change what later reads of Result return.
        ''' </summary>
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class

    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class GetDBDescriptionCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' This result is a single String, not an array, so the cast is to String.
        ''' </summary>
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class GetDBDescription1CompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' The error check and cast match GetDBDescriptionCompletedEventArgs; both classes
                ' return a single String from element 0.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class GetDBRecordsCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing at element 0 comes back as Nothing, not as an empty string.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class GetDBRecordsBytesCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' This class and the next one both cast element 0 to a Byte array. They differ only in the
        ''' operation whose completion they report.
        ''' </summary>
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class

    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class GetDBRecordBytesCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' A wrong element type raises InvalidCastException here, only after the error and
                ' cancellation checks have passed.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class

    <DebuggerStepThrough>  _
    <DesignerCategory("code")>  _
    <GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")>  _
    Public Class RetrieveLabListCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' This is the only result that returns the structured types defined above: an array of
        ''' Product, each leading down through LabPacks and Sections to Labs.
        ''' </summary>
        Public ReadOnly Property Result() As Product()
            Get
                Me.RaiseExceptionIfNecessary
                ' The cast yields the deserialized Product array as is; any level of the nesting
                ' below it may contain Nothing arrays.
                Return CType(Me.results(0),Product())
            End Get
        End Property
    End Class

End Namespace
