' Defines the XML data shapes exchanged with a user-access web service and the completion
' arguments its asynchronous calls deliver. The entity classes are plain holders whose public
' properties map one-to-one to XML elements in a single service namespace, read and written by
' XmlSerializer: Company holds License objects, License holds TestInfo objects, and TestInfo
' points to Certification, Author and Publisher. License is the base of three variants that the
' serializer learns about through XmlInclude. Each CompletedEventArgs class wraps the object array
' of one finished call and exposes element 0 as a typed Result, which throws first if the call
' failed or was cancelled. Option Strict Off allows implicit late-bound conversions, but every
' conversion shown here is an explicit CType.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace UserAccessServices
    
    ''' <summary>
    ''' Root record for an organisation's account: contact details, an administrator name and pass
    ''' string, branding colors and the licenses it owns. XmlTypeAttribute places the type in the
    ''' service's XML namespace, and no property overrides its element name, so renaming the class
    ''' or a property changes the wire contract. XmlSerializer writes elements in property
    ''' declaration order, so reordering the properties changes the element sequence the service
    ''' receives.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class Company
        
        ''' <summary>
        ''' Nested BrandingStyle. Nothing is allowed and is simply left out of the XML, so readers
        ''' must check it before reading any color.
        ''' </summary>
        Private panelStyleField As BrandingStyle
        
        Private adminNameField As String
        
        ''' <summary>
        ''' Stored and serialized exactly as given. No property in this class transforms, checks or
        ''' masks the value.
        ''' </summary>
        Private adminPassField As String
        
        Private addressField As String
        
        Private cityField As String
        
        Private stateField As String
        
        Private zipField As String
        
        Private countryField As String
        
        Private phoneNumberField As String
        
        ''' <summary>
        ''' Typed as the base License array. Because of the XmlInclude list on License, its elements
        ''' can be any of the three derived types and deserialize back as those types.
        ''' </summary>
        Private licensesField() As License
        
        Private nameField As String
        
        ''' <summary>
        ''' Integer with no matching Specified member, so XmlSerializer always writes it. An unset
        ''' value goes out as 0, and a missing element reads back as 0.
        ''' </summary>
        Private companyIDField As Integer
        
        Public Property PanelStyle() As BrandingStyle
            Get
                Return Me.panelStyleField
            End Get
            Set
                Me.panelStyleField = value
            End Set
        End Property
        
        Public Property AdminName() As String
            Get
                Return Me.adminNameField
            End Get
            Set
                Me.adminNameField = value
            End Set
        End Property
        
        Public Property AdminPass() As String
            Get
                Return Me.adminPassField
            End Get
            Set
                Me.adminPassField = value
            End Set
        End Property
        
        Public Property Address() As String
            Get
                Return Me.addressField
            End Get
            Set
                Me.addressField = value
            End Set
        End Property
        
        Public Property City() As String
            Get
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
            End Set
        End Property
        
        Public Property State() As String
            Get
                Return Me.stateField
            End Get
            Set
                Me.stateField = value
            End Set
        End Property
        
        Public Property Zip() As String
            Get
                Return Me.zipField
            End Get
            Set
                Me.zipField = value
            End Set
        End Property
        
        Public Property Country() As String
            Get
                Return Me.countryField
            End Get
            Set
                Me.countryField = value
            End Set
        End Property
        
        Public Property PhoneNumber() As String
            Get
                Return Me.phoneNumberField
            End Get
            Set
                Me.phoneNumberField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Returns the stored array itself rather than a copy, so replacing an element through the
        ''' returned array changes this Company.
        ''' </summary>
        Public Property Licenses() As License()
            Get
                Return Me.licensesField
            End Get
            Set
                Me.licensesField = value
            End Set
        End Property
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' License carries its own CompanyID as well. Nothing in these classes keeps the two values
        ''' in step, so code that moves a license between companies must update both.
        ''' </summary>
        Public Property CompanyID() As Integer
            Get
                Return Me.companyIDField
            End Get
            Set
                Me.companyIDField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Three color values kept as free text. Nothing here parses or validates them, so any format
    ''' rule belongs to the code that renders them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class BrandingStyle
        
        Private borderColorField As String
        
        Private fontColorField As String
        
        Private backgroundColorField As String
        
        Public Property BorderColor() As String
            Get
                Return Me.borderColorField
            End Get
            Set
                Me.borderColorField = value
            End Set
        End Property
        
        Public Property FontColor() As String
            Get
                Return Me.fontColorField
            End Get
            Set
                Me.fontColorField = value
            End Set
        End Property
        
        Public Property BackgroundColor() As String
            Get
                Return Me.backgroundColorField
            End Get
            Set
                Me.backgroundColorField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Reply shape for the activateProductNonBEE call, whose completion args cast element 0 to this
    ''' type. Either string may be Nothing when the XML omits it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class ActivationResponse
        
        Private messageField As String
        
        Private unlockCodeField As String
        
        Public Property Message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Carried as an opaque string. This class neither builds nor checks it.
        ''' </summary>
        Public Property UnlockCode() As String
            Get
                Return Me.unlockCodeField
            End Get
            Set
                Me.unlockCodeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Reply shape for the ActivateProductBEE call. ResultCode reads as 0 when its element is
    ''' absent, so on this side a real 0 cannot be told apart from a missing code.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class ActivationResult
        
        ''' <summary>
        ''' No Specified member, so this integer is always serialized, even when it was never set.
        ''' </summary>
        Private resultCodeField As Integer
        
        Private messageField As String
        
        Private levelField As Level
        
        Public Property ResultCode() As Integer
            Get
                Return Me.resultCodeField
            End Get
            Set
                Me.resultCodeField = value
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
        
        Public Property Level() As Level
            Get
                Return Me.levelField
            End Get
            Set
                Me.levelField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Publisher details referenced from TestInfo.Publisher. All three values are free text, and
    ''' Url is a plain String, so nothing here checks that it is a well-formed address.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class Publisher
        
        Private nameField As String
        
        Private descriptionField As String
        
        Private urlField As String
        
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
        
        Public Property Url() As String
            Get
                Return Me.urlField
            End Get
            Set
                Me.urlField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Author details referenced from TestInfo.Author2, alongside the plain-text TestInfo.Author
    ''' string.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class Author
        
        ''' <summary>
        ''' Integer, so it is always written, and an absent element reads back as 0.
        ''' </summary>
        Private idField As Integer
        
        Private nameField As String
        
        Private emailField As String
        
        Private bioField As String
        
        ''' <summary>
        ''' Raw bytes for the author's photo. A Nothing array is omitted from the XML, and an empty
        ''' array serializes as an empty element.
        ''' </summary>
        Private photoAsImageBytesField() As Byte
        
        Private toolTipField As String
        
        Public Property ID() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property Email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
            End Set
        End Property
        
        Public Property Bio() As String
            Get
                Return Me.bioField
            End Get
            Set
                Me.bioField = value
            End Set
        End Property
        
        ''' <summary>
        ''' DataType base64Binary makes XmlSerializer write the whole array as one base64 text
        ''' element. For example, bytes 1, 2, 3 go out as AQID and decode back to the same three
        ''' bytes.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property PhotoAsImageBytes() As Byte()
            Get
                Return Me.photoAsImageBytesField
            End Get
            Set
                Me.photoAsImageBytesField = value
            End Set
        End Property
        
        Public Property ToolTip() As String
            Get
                Return Me.toolTipField
            End Get
            Set
                Me.toolTipField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Named group of exams used inside TestInfo.Certifications.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class Certification
        
        Private nameField As String
        
        ''' <summary>
        ''' Typed as Object, so XmlSerializer tags each element with xsi:type on output and can only
        ''' write runtime types it knows. Callers must test each element's runtime type before
        ''' casting.
        ''' </summary>
        Private examsField() As Object
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Returns the stored array by reference, so edits to its elements are seen by every holder
        ''' of this Certification.
        ''' </summary>
        Public Property Exams() As Object()
            Get
                Return Me.examsField
            End Get
            Set
                Me.examsField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Catalogue entry for one exam product: identity and inventory numbers, descriptive text,
    ''' parameters of the real exam, and question-bank and priority-group settings. None of the
    ''' Integer or Boolean properties has a Specified companion, so each is always serialized, and a
    ''' missing element reads back as 0 or False. Consumers therefore cannot tell "not sent" apart
    ''' from zero or false.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class TestInfo
        
        Private examIDField As Integer
        
        Private inventoryIDField As Integer
        
        ''' <summary>
        ''' Structured certification list, kept next to the single free-text Certification string.
        ''' Nothing here derives one from the other, so code that writes one and expects the other
        ''' to match must set both.
        ''' </summary>
        Private certificationsField() As Certification
        
        Private certificationField As String
        
        ''' <summary>
        ''' Plain flag carried as-is. Its relation to DemoForcedActive, and to a license being a
        ''' DemoLicense, is not enforced by these classes.
        ''' </summary>
        Private isDemoField As Boolean
        
        Private sKUField As String
        
        Private discontinuedField As Boolean
        
        Private vendorField As String
        
        Private realExamNumberField As String
        
        Private supportDirectoryField As String
        
        Private questionCountField As Integer
        
        Private nameField As String
        
        Private legacyNameField As String
        
        Private shortNameField As String
        
        Private descriptionField As String
        
        ''' <summary>
        ''' Free-text author name kept next to the structured Author2 object. The two are
        ''' independent, and either may be Nothing.
        ''' </summary>
        Private authorField As String
        
        ''' <summary>
        ''' Typed as the Author class even though this class also has a String property named
        ''' Author. Each property serializes as its own element.
        ''' </summary>
        Private author2Field As Author
        
        Private publisherField As Publisher
        
        ''' <summary>
        ''' Free text carried unchanged; no parsing happens during serialization.
        ''' </summary>
        Private examChangeLogTxtField As String
        
        ''' <summary>
        ''' Kept as a String rather than a Date, so no date parsing or time-zone conversion happens
        ''' during serialization. The format is whatever the service sends.
        ''' </summary>
        Private modifiedField As String
        
        ''' <summary>
        ''' Version kept as text, so comparisons are string comparisons unless the caller parses it.
        ''' </summary>
        Private examVersionField As String
        
        Private productIDField As String
        
        ''' <summary>
        ''' Real-exam parameters follow. Each is an independent integer or flag with no range check,
        ''' and 0 is also the value an absent element leaves.
        ''' </summary>
        Private realExamQuestionCountField As Integer
        
        Private realExamPassingScoreField As Integer
        
        ''' <summary>
        ''' A caller deriving a pass ratio from RealExamPassingScore and this total must guard
        ''' against a total of 0.
        ''' </summary>
        Private realExamTotalScoreField As Integer
        
        ''' <summary>
        ''' Whole minutes only. Fractions cannot be represented, and 0 may mean the value was
        ''' absent.
        ''' </summary>
        Private realExamTimeLimitInMinutesField As Integer
        
        Private realExamCanNavigateBackwardsField As Boolean
        
        ''' <summary>
        ''' Min and Max come as separate pairs, here and for questions per case study. Nothing
        ''' enforces Min &lt;= Max, so readers should tolerate inverted or all-zero ranges.
        ''' </summary>
        Private realExamCaseStudyCountMinField As Integer
        
        Private realExamCaseStudyCountMaxField As Integer
        
        Private realExamQuesCountPerCaseStudyMinField As Integer
        
        Private realExamQuesCountPerCaseStudyMaxField As Integer
        
        ''' <summary>
        ''' Bank count plus the distribution flags that follow are stored independently. Nothing
        ''' here makes the two Distribute flags mutually exclusive, or ties them to
        ''' UsingAuthorAssignedQuestions.
        ''' </summary>
        Private numberOfExamBanksField As Integer
        
        Private usingAuthorAssignedQuestionsField As Boolean
        
        Private distributeUnassignedQuestionsToQuestionBanksField As Boolean
        
        Private distributeUnassignedQuestionsToCustomBankField As Boolean
        
        ''' <summary>
        ''' Carried independently of IsDemo; any precedence between the two is decided by the code
        ''' that reads them.
        ''' </summary>
        Private demoForcedActiveField As Boolean
        
        ''' <summary>
        ''' Stored separately from UsePriorityGroups. No property here derives one flag from the
        ''' other.
        ''' </summary>
        Private treatAllQuestionsAsHavingPriorityGroupField As Boolean
        
        Private usePriorityGroupsField As Boolean
        
        Public Property ExamID() As Integer
            Get
                Return Me.examIDField
            End Get
            Set
                Me.examIDField = value
            End Set
        End Property
        
        Public Property InventoryID() As Integer
            Get
                Return Me.inventoryIDField
            End Get
            Set
                Me.inventoryIDField = value
            End Set
        End Property
        
        Public Property Certifications() As Certification()
            Get
                Return Me.certificationsField
            End Get
            Set
                Me.certificationsField = value
            End Set
        End Property
        
        Public Property Certification() As String
            Get
                Return Me.certificationField
            End Get
            Set
                Me.certificationField = value
            End Set
        End Property
        
        Public Property IsDemo() As Boolean
            Get
                Return Me.isDemoField
            End Get
            Set
                Me.isDemoField = value
            End Set
        End Property
        
        Public Property SKU() As String
            Get
                Return Me.sKUField
            End Get
            Set
                Me.sKUField = value
            End Set
        End Property
        
        Public Property Discontinued() As Boolean
            Get
                Return Me.discontinuedField
            End Get
            Set
                Me.discontinuedField = value
            End Set
        End Property
        
        Public Property Vendor() As String
            Get
                Return Me.vendorField
            End Get
            Set
                Me.vendorField = value
            End Set
        End Property
        
        Public Property RealExamNumber() As String
            Get
                Return Me.realExamNumberField
            End Get
            Set
                Me.realExamNumberField = value
            End Set
        End Property
        
        Public Property SupportDirectory() As String
            Get
                Return Me.supportDirectoryField
            End Get
            Set
                Me.supportDirectoryField = value
            End Set
        End Property
        
        Public Property QuestionCount() As Integer
            Get
                Return Me.questionCountField
            End Get
            Set
                Me.questionCountField = value
            End Set
        End Property
        
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        Public Property LegacyName() As String
            Get
                Return Me.legacyNameField
            End Get
            Set
                Me.legacyNameField = value
            End Set
        End Property
        
        Public Property ShortName() As String
            Get
                Return Me.shortNameField
            End Get
            Set
                Me.shortNameField = value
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
        
        Public Property Author() As String
            Get
                Return Me.authorField
            End Get
            Set
                Me.authorField = value
            End Set
        End Property
        
        Public Property Author2() As Author
            Get
                Return Me.author2Field
            End Get
            Set
                Me.author2Field = value
            End Set
        End Property
        
        Public Property Publisher() As Publisher
            Get
                Return Me.publisherField
            End Get
            Set
                Me.publisherField = value
            End Set
        End Property
        
        Public Property ExamChangeLogTxt() As String
            Get
                Return Me.examChangeLogTxtField
            End Get
            Set
                Me.examChangeLogTxtField = value
            End Set
        End Property
        
        Public Property Modified() As String
            Get
                Return Me.modifiedField
            End Get
            Set
                Me.modifiedField = value
            End Set
        End Property
        
        Public Property ExamVersion() As String
            Get
                Return Me.examVersionField
            End Get
            Set
                Me.examVersionField = value
            End Set
        End Property
        
        Public Property ProductID() As String
            Get
                Return Me.productIDField
            End Get
            Set
                Me.productIDField = value
            End Set
        End Property
        
        Public Property RealExamQuestionCount() As Integer
            Get
                Return Me.realExamQuestionCountField
            End Get
            Set
                Me.realExamQuestionCountField = value
            End Set
        End Property
        
        Public Property RealExamPassingScore() As Integer
            Get
                Return Me.realExamPassingScoreField
            End Get
            Set
                Me.realExamPassingScoreField = value
            End Set
        End Property
        
        Public Property RealExamTotalScore() As Integer
            Get
                Return Me.realExamTotalScoreField
            End Get
            Set
                Me.realExamTotalScoreField = value
            End Set
        End Property
        
        Public Property RealExamTimeLimitInMinutes() As Integer
            Get
                Return Me.realExamTimeLimitInMinutesField
            End Get
            Set
                Me.realExamTimeLimitInMinutesField = value
            End Set
        End Property
        
        Public Property RealExamCanNavigateBackwards() As Boolean
            Get
                Return Me.realExamCanNavigateBackwardsField
            End Get
            Set
                Me.realExamCanNavigateBackwardsField = value
            End Set
        End Property
        
        Public Property RealExamCaseStudyCountMin() As Integer
            Get
                Return Me.realExamCaseStudyCountMinField
            End Get
            Set
                Me.realExamCaseStudyCountMinField = value
            End Set
        End Property
        
        Public Property RealExamCaseStudyCountMax() As Integer
            Get
                Return Me.realExamCaseStudyCountMaxField
            End Get
            Set
                Me.realExamCaseStudyCountMaxField = value
            End Set
        End Property
        
        Public Property RealExamQuesCountPerCaseStudyMin() As Integer
            Get
                Return Me.realExamQuesCountPerCaseStudyMinField
            End Get
            Set
                Me.realExamQuesCountPerCaseStudyMinField = value
            End Set
        End Property
        
        Public Property RealExamQuesCountPerCaseStudyMax() As Integer
            Get
                Return Me.realExamQuesCountPerCaseStudyMaxField
            End Get
            Set
                Me.realExamQuesCountPerCaseStudyMaxField = value
            End Set
        End Property
        
        Public Property NumberOfExamBanks() As Integer
            Get
                Return Me.numberOfExamBanksField
            End Get
            Set
                Me.numberOfExamBanksField = value
            End Set
        End Property
        
        Public Property UsingAuthorAssignedQuestions() As Boolean
            Get
                Return Me.usingAuthorAssignedQuestionsField
            End Get
            Set
                Me.usingAuthorAssignedQuestionsField = value
            End Set
        End Property
        
        Public Property DistributeUnassignedQuestionsToQuestionBanks() As Boolean
            Get
                Return Me.distributeUnassignedQuestionsToQuestionBanksField
            End Get
            Set
                Me.distributeUnassignedQuestionsToQuestionBanksField = value
            End Set
        End Property
        
        Public Property DistributeUnassignedQuestionsToCustomBank() As Boolean
            Get
                Return Me.distributeUnassignedQuestionsToCustomBankField
            End Get
            Set
                Me.distributeUnassignedQuestionsToCustomBankField = value
            End Set
        End Property
        
        Public Property DemoForcedActive() As Boolean
            Get
                Return Me.demoForcedActiveField
            End Get
            Set
                Me.demoForcedActiveField = value
            End Set
        End Property
        
        Public Property TreatAllQuestionsAsHavingPriorityGroup() As Boolean
            Get
                Return Me.treatAllQuestionsAsHavingPriorityGroupField
            End Get
            Set
                Me.treatAllQuestionsAsHavingPriorityGroupField = value
            End Set
        End Property
        
        Public Property UsePriorityGroups() As Boolean
            Get
                Return Me.usePriorityGroupsField
            End Get
            Set
                Me.usePriorityGroupsField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Base license record. The three XmlInclude attributes register LicenseTemplate, DemoLicense
    ''' and StandAloneLicense with XmlSerializer, so an element declared as License can carry any of
    ''' them, marked by xsi:type, and is rebuilt as that derived class. A new subclass must also be
    ''' added to this list, or XmlSerializer throws InvalidOperationException when it meets an
    ''' instance.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(LicenseTemplate)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DemoLicense)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(StandAloneLicense))>  _
    Public Class License
        
        ''' <summary>
        ''' Date is a value type with no Specified member, so it is always written. A license whose
        ''' expiration was never set goes out carrying Date's default value.
        ''' </summary>
        Private expirationField As Date
        
        ''' <summary>
        ''' No range check. Zero or negative seat counts pass through unchanged.
        ''' </summary>
        Private seatsField As Integer
        
        Private descriptionField As String
        
        ''' <summary>
        ''' Plain flag. These classes do nothing to coordinate it across concurrent users.
        ''' </summary>
        Private checkedOutField As Boolean
        
        ''' <summary>
        ''' Tests covered by this license, shared by reference through the property. A Nothing array
        ''' is omitted from the XML.
        ''' </summary>
        Private licensedTestsField() As TestInfo
        
        ''' <summary>
        ''' Integer, so it is always serialized. An absent element yields 0.
        ''' </summary>
        Private licenseIDField As Integer
        
        Private companyIDField As Integer
        
        Public Property Expiration() As Date
            Get
                Return Me.expirationField
            End Get
            Set
                Me.expirationField = value
            End Set
        End Property
        
        Public Property Seats() As Integer
            Get
                Return Me.seatsField
            End Get
            Set
                Me.seatsField = value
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
        
        Public Property CheckedOut() As Boolean
            Get
                Return Me.checkedOutField
            End Get
            Set
                Me.checkedOutField = value
            End Set
        End Property
        
        Public Property LicensedTests() As TestInfo()
            Get
                Return Me.licensedTestsField
            End Get
            Set
                Me.licensedTestsField = value
            End Set
        End Property
        
        Public Property LicenseID() As Integer
            Get
                Return Me.licenseIDField
            End Get
            Set
                Me.licenseIDField = value
            End Set
        End Property
        
        Public Property CompanyID() As Integer
            Get
                Return Me.companyIDField
            End Get
            Set
                Me.companyIDField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Adds an integer LicensePeriod to License; the code does not state its unit. XmlSerializer
    ''' writes the inherited License elements first, then LicensePeriod.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class LicenseTemplate
        Inherits License
        
        ''' <summary>
        ''' Always serialized as an integer, so an unset period goes out as 0.
        ''' </summary>
        Private licensePeriodField As Integer
        
        Public Property LicensePeriod() As Integer
            Get
                Return Me.licensePeriodField
            End Get
            Set
                Me.licensePeriodField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' License variant that adds an activation key, its numeric ID and a unique key as raw bytes.
    ''' Inherited elements serialize before these three.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class StandAloneLicense
        Inherits License
        
        Private activationKeyIDField As Integer
        
        ''' <summary>
        ''' Opaque key string, stored and serialized exactly as given.
        ''' </summary>
        Private activationKeyField As String
        
        Private uniqueKeyField() As Byte
        
        Public Property ActivationKeyID() As Integer
            Get
                Return Me.activationKeyIDField
            End Get
            Set
                Me.activationKeyIDField = value
            End Set
        End Property
        
        Public Property ActivationKey() As String
            Get
                Return Me.activationKeyField
            End Get
            Set
                Me.activationKeyField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Written as a single base64 element like Author.PhotoAsImageBytes. A Nothing array omits
        ''' the element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property UniqueKey() As Byte()
            Get
                Return Me.uniqueKeyField
            End Get
            Set
                Me.uniqueKeyField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Adds no members. Its only effect is a distinct runtime type, which XmlSerializer carries as
    ''' xsi:type, so code can tell a demo license apart with TypeOf ... Is DemoLicense.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/UserAccess")>  _
    Public Class DemoLicense
        Inherits License
    End Class
    
    ''' <summary>
    ''' Argument passed to the completion handler of the asynchronous userLogin call. The
    ''' AsyncCompletedEventArgs base stores the error, the cancellation flag and the caller's user
    ''' state; this class adds the raw reply values.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class userLoginCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Decoded return values of the call, in reply order. Only index 0 is read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend, so only code in this assembly, such as the proxy's completion callback, can
        ''' build these. The array is stored as passed, without copying.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' RaiseExceptionIfNecessary runs first. If Error is set, it throws a
        ''' TargetInvocationException wrapping that error; if the call was cancelled, it throws
        ''' InvalidOperationException. Handlers should therefore check Error and Cancelled before
        ''' reading Result. Otherwise element 0 is cast to User: Nothing passes through as Nothing,
        ''' and an object of another type throws InvalidCastException.
        ''' </summary>
        Public ReadOnly Property Result() As User
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),User)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for the asynchronous userLogin1 call. It is built the same way as
    ''' userLoginCompletedEventArgs and also yields a User.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class userLogin1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Throws on a failed or cancelled call before the cast. A Nothing or missing results array
        ''' makes the index throw instead.
        ''' </summary>
        Public ReadOnly Property Result() As User
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),User)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for the asynchronous authenticateAuthor call, whose single return value
    ''' is a Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class authenticateAuthorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' CType goes through VB's runtime conversion here. A Nothing in element 0 becomes False,
        ''' so an empty reply reads as a negative answer, and a value that cannot convert throws
        ''' InvalidCastException.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for the asynchronous isAuthorizedForContent call, returning a Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class isAuthorizedForContentCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' As with authenticateAuthor, Nothing converts to False, so only an error or cancellation
        ''' raises an exception before the value is read.
        ''' </summary>
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for runtimeIsAuthorizedForContent. It is a separate class from
    ''' isAuthorizedForContentCompletedEventArgs, so the two calls' handlers cannot be swapped, even
    ''' though both return a Boolean.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class runtimeIsAuthorizedForContentCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for ActivateProductBEE, whose reply is an ActivationResult object.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ActivateProductBEECompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Element 0 is cast to ActivationResult after the error and cancel check. Nothing is
        ''' returned as Nothing, so handlers must null-check before reading ResultCode.
        ''' </summary>
        Public ReadOnly Property Result() As ActivationResult
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ActivationResult)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for activateProduct, whose reply is a single Integer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class activateProductCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Under VB conversion, a Nothing in element 0 becomes 0. This is indistinguishable from a
        ''' real 0 result.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for activateProductNonBEE, whose reply is an ActivationResponse with
    ''' Message and UnlockCode.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class activateProductNonBEECompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Error or cancellation throws before the cast. A reply without a body comes back as
        ''' Nothing rather than an empty ActivationResponse.
        ''' </summary>
        Public ReadOnly Property Result() As ActivationResponse
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ActivationResponse)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for UpdateMailingAddress, returning an Integer code.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class UpdateMailingAddressCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' A Nothing value converts to 0. An unconvertible value throws InvalidCastException, and
        ''' so does a failed or cancelled call, before the conversion is reached.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for the subitBugReport2 call, with an Integer result. It is a distinct
    ''' class from submitBugReport2CompletedEventArgs, so a handler typed for one cannot receive the
    ''' other.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class subitBugReport2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Same access rule as the other Integer results: the error and cancel check comes first,
        ''' then element 0 is converted, with Nothing becoming 0.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for submitBugReport2, returning an Integer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class submitBugReport2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading Result inside a handler for a failed call throws. Check e.Error first, then read
        ''' the value.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for SubmitFeedback, returning an Integer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SubmitFeedbackCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Element 0 converts to Integer after the error and cancel check. A results array with no
        ''' elements throws IndexOutOfRangeException here.
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion argument for submitBugReport, returning an Integer. It has the same structure and
    ''' access rules as the other Integer-returning completion arguments in this file.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class submitBugReportCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Same order as every other Result: RaiseExceptionIfNecessary first, then the cast, so a
        ''' cancelled call never reaches results(0).
        ''' </summary>
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
End Namespace
