' Declares the data types exchanged with the file-access web service. Each is a plain holder whose
' public properties XmlSerializer maps to child elements of the same name, inside the XML
' namespace given on the class. Every getter returns its backing field and every setter stores the
' incoming value unchanged, so nothing here validates, derives or links values. Types nest into
' object graphs: TestInfo holds Author, Publisher and Certification objects, DragAndDropChoice
' holds DragAndDropAnswer objects, and CaseStudy holds CaseStudyInfo and a tree of
' CaseStudySection. The XmlInclude lists on Answer, QuestionSubType and CaseStudy let a field
' declared as the base type carry one of the listed subclasses, which an xsi:type marker
' identifies.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace FileAccessServices
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class Diagram
        
        ''' <summary>
        ''' XmlSerializer writes properties in the order they are declared, and a derived class
        ''' writes its own after the inherited ones. Reordering or renaming properties in any class
        ''' therefore changes the XML the other side sees. A String left as Nothing is left out of
        ''' the output, and a missing element stays Nothing after reading.
        ''' </summary>
        Private fileNameField As String
        
        ''' <summary>
        ''' Value-type fields such as this Long are always written, because no matching Specified
        ''' member or default-value attribute exists. An ID that was never set goes out as 0, and a
        ''' receiver cannot tell it from an explicit zero.
        ''' </summary>
        Private questionIDField As Long
        
        ''' <summary>
        ''' Any Long is stored, including 0 or a negative number, and nothing here ties it to
        ''' QuestionID.
        ''' </summary>
        Private diagramIDField As Long
        
        '''<remarks/>
        Public Property FileName() As String
            Get
                ' Each class relies on the implicit public parameterless constructor, which
                ' XmlSerializer needs to create an instance before filling these properties on
                ' reading.
                Return Me.fileNameField
            End Get
            Set
                Me.fileNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property QuestionID() As Long
            Get
                Return Me.questionIDField
            End Get
            Set
                Me.questionIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DiagramID() As Long
            Get
                Return Me.diagramIDField
            End Get
            Set
                Me.diagramIDField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class Publisher
        
        ''' <summary>
        ''' The three Publisher strings are independent; any of them may be Nothing and is then
        ''' omitted from the XML.
        ''' </summary>
        Private nameField As String
        
        Private descriptionField As String
        
        ''' <summary>
        ''' Kept as plain text, never parsed or checked as a URI, so a malformed value passes
        ''' through serialization untouched.
        ''' </summary>
        Private urlField As String
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Url() As String
            Get
                Return Me.urlField
            End Get
            Set
                Me.urlField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class Author
        
        ''' <summary>
        ''' Integer, whereas most other IDs in this namespace are Long; copying a Long ID into it
        ''' narrows, which throws OverflowException above 2,147,483,647.
        ''' </summary>
        Private idField As Integer
        
        Private nameField As String
        
        ''' <summary>
        ''' Stored as given with no format check.
        ''' </summary>
        Private emailField As String
        
        Private bioField As String
        
        ''' <summary>
        ''' The base64Binary data type on the property sends the array as a single base64 text
        ''' element. Every 3 bytes become 4 characters, so a 30,000-byte photo adds 40,000
        ''' characters to the message. Nothing leaves the element out, and on reading an absent
        ''' element leaves the field Nothing.
        ''' </summary>
        Private photoAsImageBytesField() As Byte
        
        Private toolTipField As String
        
        '''<remarks/>
        Public Property ID() As Integer
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Bio() As String
            Get
                Return Me.bioField
            End Get
            Set
                Me.bioField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property PhotoAsImageBytes() As Byte()
            Get
                ' Returns the stored array itself, so writing into the returned array alters what
                ' this Author will later serialize.
                Return Me.photoAsImageBytesField
            End Get
            Set
                ' Keeps the caller's array reference, not a copy; later changes the caller makes
                ' to that array show up here as well.
                Me.photoAsImageBytesField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ToolTip() As String
            Get
                Return Me.toolTipField
            End Get
            Set
                Me.toolTipField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class Certification
        
        Private nameField As String
        
        ''' <summary>
        ''' Items are typed Object, so each is written with an xsi:type naming its runtime type. The
        ''' serializer can write only types it already knows, such as primitives and strings, and
        ''' throws InvalidOperationException for any other item type.
        ''' </summary>
        Private examsField() As Object
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Exams() As Object()
            Get
                Return Me.examsField
            End Get
            Set
                ' Stores the array reference as given; a Nothing array is left out of the XML.
                Me.examsField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class TestInfo
        
        ''' <summary>
        ''' Integer here, but CaseStudy.ExamID is Long; assigning that Long here throws
        ''' OverflowException for values above 2,147,483,647.
        ''' </summary>
        Private examIDField As Integer
        
        Private inventoryIDField As Integer
        
        ''' <summary>
        ''' A Nothing array is omitted. An empty array is written as an empty wrapper element and
        ''' reads back as a zero-length array, so readers must handle both Nothing and length 0.
        ''' </summary>
        Private certificationsField() As Certification
        
        ''' <summary>
        ''' A single string kept apart from the Certifications array; nothing here keeps the two in
        ''' step.
        ''' </summary>
        Private certificationField As String
        
        ''' <summary>
        ''' Like the other Boolean fields, defaults to False and is always written.
        ''' </summary>
        Private isDemoField As Boolean
        
        Private sKUField As String
        
        Private discontinuedField As Boolean
        
        Private vendorField As String
        
        Private realExamNumberField As String
        
        Private supportDirectoryField As String
        
        ''' <summary>
        ''' Set only by callers; it is not computed from any collection and has no range check, so a
        ''' negative count is stored and sent.
        ''' </summary>
        Private questionCountField As Integer
        
        Private nameField As String
        
        ''' <summary>
        ''' LegacyName, Name and ShortName are three unrelated strings; none is derived from
        ''' another.
        ''' </summary>
        Private legacyNameField As String
        
        Private shortNameField As String
        
        Private descriptionField As String
        
        ''' <summary>
        ''' The Author string and the Author2 object are separate fields; setting one leaves the
        ''' other untouched.
        ''' </summary>
        Private authorField As String
        
        ''' <summary>
        ''' Holds a reference that may be Nothing, in which case no Author element is written for
        ''' it.
        ''' </summary>
        Private author2Field As Author
        
        Private publisherField As Publisher
        
        ''' <summary>
        ''' Free text carried whole in one element; its length is not limited here.
        ''' </summary>
        Private examChangeLogTxtField As String
        
        ''' <summary>
        ''' Held as text rather than a date, so no parsing or format is enforced on either side of
        ''' the call.
        ''' </summary>
        Private modifiedField As String
        
        Private examVersionField As String
        
        ''' <summary>
        ''' A String, unlike the numeric IDs; leading zeros or letters survive unchanged.
        ''' </summary>
        Private productIDField As String
        
        Private realExamQuestionCountField As Integer
        
        ''' <summary>
        ''' Passing score and total score are independent Integers. Nothing checks that one is at
        ''' most the other, so 700 of 1000 is stored exactly as given, and so is 1200 of 1000.
        ''' </summary>
        Private realExamPassingScoreField As Integer
        
        Private realExamTotalScoreField As Integer
        
        ''' <summary>
        ''' Whole minutes as an Integer, with no lower or upper bound.
        ''' </summary>
        Private realExamTimeLimitInMinutesField As Integer
        
        Private realExamCanNavigateBackwardsField As Boolean
        
        ''' <summary>
        ''' Each Min/Max pair is stored as two separate fields with no check that Min does not
        ''' exceed Max; a pair such as 3 and 1 is stored and sent unchanged.
        ''' </summary>
        Private realExamCaseStudyCountMinField As Integer
        
        Private realExamCaseStudyCountMaxField As Integer
        
        ''' <summary>
        ''' Same pattern as the case-study count pair, and equally unchecked.
        ''' </summary>
        Private realExamQuesCountPerCaseStudyMinField As Integer
        
        Private realExamQuesCountPerCaseStudyMaxField As Integer
        
        ''' <summary>
        ''' Nothing relates this count to any QuestionBankLink data; it is stored as the caller sets
        ''' it.
        ''' </summary>
        Private numberOfExamBanksField As Integer
        
        ''' <summary>
        ''' These Boolean flags are independent and each is always serialized; nothing here rules
        ''' out combinations such as both Distribute flags being True at once.
        ''' </summary>
        Private usingAuthorAssignedQuestionsField As Boolean
        
        Private distributeUnassignedQuestionsToQuestionBanksField As Boolean
        
        Private distributeUnassignedQuestionsToCustomBankField As Boolean
        
        Private demoForcedActiveField As Boolean
        
        Private treatAllQuestionsAsHavingPriorityGroupField As Boolean
        
        ''' <summary>
        ''' Defaults to False, with no tie to TreatAllQuestionsAsHavingPriorityGroup.
        ''' </summary>
        Private usePriorityGroupsField As Boolean
        
        '''<remarks/>
        Public Property ExamID() As Integer
            Get
                Return Me.examIDField
            End Get
            Set
                Me.examIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property InventoryID() As Integer
            Get
                Return Me.inventoryIDField
            End Get
            Set
                Me.inventoryIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Certifications() As Certification()
            Get
                Return Me.certificationsField
            End Get
            Set
                Me.certificationsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Certification() As String
            Get
                Return Me.certificationField
            End Get
            Set
                Me.certificationField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property IsDemo() As Boolean
            Get
                Return Me.isDemoField
            End Get
            Set
                Me.isDemoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SKU() As String
            Get
                Return Me.sKUField
            End Get
            Set
                Me.sKUField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Discontinued() As Boolean
            Get
                Return Me.discontinuedField
            End Get
            Set
                Me.discontinuedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Vendor() As String
            Get
                Return Me.vendorField
            End Get
            Set
                Me.vendorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RealExamNumber() As String
            Get
                Return Me.realExamNumberField
            End Get
            Set
                Me.realExamNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SupportDirectory() As String
            Get
                Return Me.supportDirectoryField
            End Get
            Set
                Me.supportDirectoryField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property QuestionCount() As Integer
            Get
                Return Me.questionCountField
            End Get
            Set
                Me.questionCountField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property LegacyName() As String
            Get
                Return Me.legacyNameField
            End Get
            Set
                Me.legacyNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ShortName() As String
            Get
                Return Me.shortNameField
            End Get
            Set
                Me.shortNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Description() As String
            Get
                Return Me.descriptionField
            End Get
            Set
                Me.descriptionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Author() As String
            Get
                Return Me.authorField
            End Get
            Set
                Me.authorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Author2() As Author
            Get
                Return Me.author2Field
            End Get
            Set
                Me.author2Field = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Publisher() As Publisher
            Get
                Return Me.publisherField
            End Get
            Set
                Me.publisherField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ExamChangeLogTxt() As String
            Get
                Return Me.examChangeLogTxtField
            End Get
            Set
                Me.examChangeLogTxtField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Modified() As String
            Get
                Return Me.modifiedField
            End Get
            Set
                Me.modifiedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ExamVersion() As String
            Get
                Return Me.examVersionField
            End Get
            Set
                Me.examVersionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ProductID() As String
            Get
                Return Me.productIDField
            End Get
            Set
                Me.productIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RealExamQuestionCount() As Integer
            Get
                Return Me.realExamQuestionCountField
            End Get
            Set
                Me.realExamQuestionCountField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RealExamPassingScore() As Integer
            Get
                Return Me.realExamPassingScoreField
            End Get
            Set
                Me.realExamPassingScoreField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RealExamTotalScore() As Integer
            Get
                Return Me.realExamTotalScoreField
            End Get
            Set
                Me.realExamTotalScoreField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RealExamTimeLimitInMinutes() As Integer
            Get
                Return Me.realExamTimeLimitInMinutesField
            End Get
            Set
                Me.realExamTimeLimitInMinutesField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RealExamCanNavigateBackwards() As Boolean
            Get
                Return Me.realExamCanNavigateBackwardsField
            End Get
            Set
                Me.realExamCanNavigateBackwardsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RealExamCaseStudyCountMin() As Integer
            Get
                Return Me.realExamCaseStudyCountMinField
            End Get
            Set
                Me.realExamCaseStudyCountMinField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RealExamCaseStudyCountMax() As Integer
            Get
                Return Me.realExamCaseStudyCountMaxField
            End Get
            Set
                Me.realExamCaseStudyCountMaxField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RealExamQuesCountPerCaseStudyMin() As Integer
            Get
                Return Me.realExamQuesCountPerCaseStudyMinField
            End Get
            Set
                Me.realExamQuesCountPerCaseStudyMinField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property RealExamQuesCountPerCaseStudyMax() As Integer
            Get
                Return Me.realExamQuesCountPerCaseStudyMaxField
            End Get
            Set
                Me.realExamQuesCountPerCaseStudyMaxField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property NumberOfExamBanks() As Integer
            Get
                Return Me.numberOfExamBanksField
            End Get
            Set
                Me.numberOfExamBanksField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property UsingAuthorAssignedQuestions() As Boolean
            Get
                Return Me.usingAuthorAssignedQuestionsField
            End Get
            Set
                Me.usingAuthorAssignedQuestionsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DistributeUnassignedQuestionsToQuestionBanks() As Boolean
            Get
                Return Me.distributeUnassignedQuestionsToQuestionBanksField
            End Get
            Set
                Me.distributeUnassignedQuestionsToQuestionBanksField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DistributeUnassignedQuestionsToCustomBank() As Boolean
            Get
                Return Me.distributeUnassignedQuestionsToCustomBankField
            End Get
            Set
                Me.distributeUnassignedQuestionsToCustomBankField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DemoForcedActive() As Boolean
            Get
                Return Me.demoForcedActiveField
            End Get
            Set
                Me.demoForcedActiveField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TreatAllQuestionsAsHavingPriorityGroup() As Boolean
            Get
                Return Me.treatAllQuestionsAsHavingPriorityGroupField
            End Get
            Set
                Me.treatAllQuestionsAsHavingPriorityGroupField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property UsePriorityGroups() As Boolean
            Get
                Return Me.usePriorityGroupsField
            End Get
            Set
                Me.usePriorityGroupsField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class DragAndDropChoice
        
        ''' <summary>
        ''' These position and size fields are separate from the same-named fields on
        ''' DragAndDropAnswer; nothing copies values between a choice and its answers.
        ''' </summary>
        Private startXField As Integer
        
        Private startYField As Integer
        
        Private widthField As Integer
        
        Private heightField As Integer
        
        ''' <summary>
        ''' Long, like QuestionID, so IDs above Integer range fit.
        ''' </summary>
        Private choiceIDField As Long
        
        Private questionIDField As Long
        
        Private sKUField As String
        
        Private textField As String
        
        ''' <summary>
        ''' The three answer references may point at one shared instance. XmlSerializer does not
        ''' preserve shared references, so it writes that instance once per property, and after a
        ''' round trip they become three separate objects.
        ''' </summary>
        Private correctAnswerField As DragAndDropAnswer
        
        Private selectedAnswerField As DragAndDropAnswer
        
        ''' <summary>
        ''' Nothing here moves SelectedAnswer into this field; callers must assign it themselves if
        ''' they want it kept.
        ''' </summary>
        Private previouslySelectedAnswerField As DragAndDropAnswer
        
        '''<remarks/>
        Public Property StartX() As Integer
            Get
                Return Me.startXField
            End Get
            Set
                ' Like every setter here, it stores the value without clamping, so negative
                ' coordinates and sizes pass through.
                Me.startXField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property StartY() As Integer
            Get
                Return Me.startYField
            End Get
            Set
                Me.startYField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Width() As Integer
            Get
                Return Me.widthField
            End Get
            Set
                Me.widthField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Height() As Integer
            Get
                Return Me.heightField
            End Get
            Set
                Me.heightField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ChoiceID() As Long
            Get
                Return Me.choiceIDField
            End Get
            Set
                Me.choiceIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property QuestionID() As Long
            Get
                Return Me.questionIDField
            End Get
            Set
                Me.questionIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SKU() As String
            Get
                Return Me.sKUField
            End Get
            Set
                Me.sKUField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set
                Me.textField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CorrectAnswer() As DragAndDropAnswer
            Get
                Return Me.correctAnswerField
            End Get
            Set
                Me.correctAnswerField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SelectedAnswer() As DragAndDropAnswer
            Get
                Return Me.selectedAnswerField
            End Get
            Set
                Me.selectedAnswerField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PreviouslySelectedAnswer() As DragAndDropAnswer
            Get
                Return Me.previouslySelectedAnswerField
            End Get
            Set
                Me.previouslySelectedAnswerField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class DragAndDropAnswer
        Inherits Answer
        
        ''' <summary>
        ''' These fields follow the inherited Answer elements in the XML.
        ''' </summary>
        Private startXField As Integer
        
        Private startYField As Integer
        
        Private widthField As Integer
        
        Private heightField As Integer
        
        ''' <summary>
        ''' SelectedChoice and CorrectChoice are plain Integers. Nothing compares them or ties them
        ''' to the Correct and Selected flags inherited from Answer, so they can disagree with those
        ''' flags.
        ''' </summary>
        Private selectedChoiceField As Integer
        
        Private correctChoiceField As Integer
        
        '''<remarks/>
        Public Property StartX() As Integer
            Get
                Return Me.startXField
            End Get
            Set
                Me.startXField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property StartY() As Integer
            Get
                Return Me.startYField
            End Get
            Set
                Me.startYField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Width() As Integer
            Get
                Return Me.widthField
            End Get
            Set
                Me.widthField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Height() As Integer
            Get
                Return Me.heightField
            End Get
            Set
                Me.heightField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SelectedChoice() As Integer
            Get
                Return Me.selectedChoiceField
            End Get
            Set
                ' Stored as given, with no check against CorrectChoice.
                Me.selectedChoiceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CorrectChoice() As Integer
            Get
                Return Me.correctChoiceField
            End Get
            Set
                Me.correctChoiceField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ImageAnswer)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WebAnswer)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DragAndDropAnswer))>  _
    Partial Public Class Answer
        
        ''' <summary>
        ''' Because of the XmlInclude list, a field typed Answer may hold an ImageAnswer, WebAnswer
        ''' or DragAndDropAnswer and round-trips as that subclass through an xsi:type marker.
        ''' Assigning a subclass missing from that list makes serialization throw.
        ''' </summary>
        Private questionIDField As Long
        
        Private sKUField As String
        
        ''' <summary>
        ''' ProductID and SKU are separate strings with no consistency check between them.
        ''' </summary>
        Private productIDField As String
        
        ''' <summary>
        ''' A Long that defaults to 0 and is always written.
        ''' </summary>
        Private answerIDField As Long
        
        Private textField As String
        
        ''' <summary>
        ''' Correct and Selected are independent flags. Correct True with Selected False is stored
        ''' exactly as set, and no scoring happens here.
        ''' </summary>
        Private correctField As Boolean
        
        Private selectedField As Boolean
        
        '''<remarks/>
        Public Property QuestionID() As Long
            Get
                Return Me.questionIDField
            End Get
            Set
                Me.questionIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SKU() As String
            Get
                Return Me.sKUField
            End Get
            Set
                Me.sKUField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ProductID() As String
            Get
                Return Me.productIDField
            End Get
            Set
                Me.productIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AnswerID() As Long
            Get
                Return Me.answerIDField
            End Get
            Set
                Me.answerIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set
                Me.textField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Correct() As Boolean
            Get
                Return Me.correctField
            End Get
            Set
                Me.correctField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Selected() As Boolean
            Get
                Return Me.selectedField
            End Get
            Set
                ' Stores the flag only; setting it does not clear Selected on any other Answer.
                Me.selectedField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class ImageAnswer
        Inherits Answer
        
        ''' <summary>
        ''' The only member ImageAnswer adds; it is written after the inherited Answer elements and
        ''' is omitted when Nothing.
        ''' </summary>
        Private fileNameField As String
        
        '''<remarks/>
        Public Property FileName() As String
            Get
                Return Me.fileNameField
            End Get
            Set
                ' Stored as plain text, and no file is checked or opened here.
                Me.fileNameField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class WebAnswer
        Inherits Answer
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class WeightedScoringGroup
        
        ''' <summary>
        ''' An Integer ID, with no uniqueness check across groups.
        ''' </summary>
        Private groupIdField As Integer
        
        Private groupNameField As String
        
        ''' <summary>
        ''' A Double with no range check, so zero, negative, NaN or infinite weights are stored.
        ''' XmlSerializer writes NaN and the infinities as the schema tokens NaN, INF and -INF.
        ''' </summary>
        Private weightField As Double
        
        '''<remarks/>
        Public Property GroupId() As Integer
            Get
                Return Me.groupIdField
            End Get
            Set
                Me.groupIdField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property GroupName() As String
            Get
                Return Me.groupNameField
            End Get
            Set
                Me.groupNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Weight() As Double
            Get
                Return Me.weightField
            End Get
            Set
                ' Nothing here normalizes weights across groups; each group keeps exactly the
                ' value it is given.
                Me.weightField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(QuestionSubTypeAP)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(QuestionSubTypeN)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(QuestionSubTypeNC)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(QuestionSubTypeNP)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(QuestionSubType1C)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(QuestionSubTypeAC))>  _
    Partial Public MustInherit Class QuestionSubType
        
        ''' <summary>
        ''' The class is MustInherit, so only the six subclasses in its XmlInclude list can fill a
        ''' QuestionSubType field. On reading, the serializer creates the subclass named by
        ''' xsi:type. None of the six adds a member, so that marker is the only difference between
        ''' them in the XML.
        ''' </summary>
        Private titleField As String
        
        Private textField As String
        
        ''' <summary>
        ''' A Long that defaults to 0 and is always written.
        ''' </summary>
        Private questionSubTypeIDField As Long
        
        '''<remarks/>
        Public Property Title() As String
            Get
                Return Me.titleField
            End Get
            Set
                Me.titleField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Text() As String
            Get
                ' Title and Text are separate strings; either may be Nothing.
                Return Me.textField
            End Get
            Set
                Me.textField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property QuestionSubTypeID() As Long
            Get
                Return Me.questionSubTypeIDField
            End Get
            Set
                Me.questionSubTypeIDField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class QuestionSubTypeNP
        Inherits QuestionSubType
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class QuestionSubTypeAC
        Inherits QuestionSubType
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class QuestionSubType1C
        Inherits QuestionSubType
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class QuestionSubTypeN
        Inherits QuestionSubType
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class QuestionSubTypeNC
        Inherits QuestionSubType
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class QuestionSubTypeAP
        Inherits QuestionSubType
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class CaseStudyInfo
        
        ''' <summary>
        ''' Timed does not gate the time fields; both Doubles keep their values even while Timed is
        ''' False.
        ''' </summary>
        Private timedField As Boolean
        
        ''' <summary>
        ''' A Double with no unit or range enforced here; a negative value is stored unchanged.
        ''' </summary>
        Private timeForCaseDescriptionField As Double
        
        Private timeForEachQuestionField As Double
        
        Private showReviewScreenField As Boolean
        
        Private confirmOnExitField As Boolean
        
        Private retakableField As Boolean
        
        ''' <summary>
        ''' An Integer, while the time allowances are Doubles, so comparing them widens this value
        ''' to Double.
        ''' </summary>
        Private elapsedTimeField As Integer
        
        ''' <summary>
        ''' This ID and the owning CaseStudy.CaseStudyID are separate copies; attaching an Info
        ''' object to a case study does not make them equal.
        ''' </summary>
        Private caseStudyIDField As Long
        
        ''' <summary>
        ''' This object's own ID, distinct from CaseStudyID.
        ''' </summary>
        Private caseStudyInfoIDField As Long
        
        '''<remarks/>
        Public Property Timed() As Boolean
            Get
                Return Me.timedField
            End Get
            Set
                Me.timedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TimeForCaseDescription() As Double
            Get
                Return Me.timeForCaseDescriptionField
            End Get
            Set
                Me.timeForCaseDescriptionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TimeForEachQuestion() As Double
            Get
                Return Me.timeForEachQuestionField
            End Get
            Set
                Me.timeForEachQuestionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ShowReviewScreen() As Boolean
            Get
                Return Me.showReviewScreenField
            End Get
            Set
                Me.showReviewScreenField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ConfirmOnExit() As Boolean
            Get
                Return Me.confirmOnExitField
            End Get
            Set
                Me.confirmOnExitField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Retakable() As Boolean
            Get
                Return Me.retakableField
            End Get
            Set
                Me.retakableField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ElapsedTime() As Integer
            Get
                Return Me.elapsedTimeField
            End Get
            Set
                Me.elapsedTimeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CaseStudyID() As Long
            Get
                Return Me.caseStudyIDField
            End Get
            Set
                Me.caseStudyIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CaseStudyInfoID() As Long
            Get
                Return Me.caseStudyInfoIDField
            End Get
            Set
                Me.caseStudyInfoIDField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class CaseStudySection
        
        Private caseStudySectionIDField As Long
        
        Private titleField As String
        
        Private textField As String
        
        ''' <summary>
        ''' Stored but not used for ordering here; sections serialize in array order whatever their
        ''' Priority values.
        ''' </summary>
        Private priorityField As Integer
        
        ''' <summary>
        ''' A self-referencing array that forms a tree, written as nested elements to any depth. A
        ''' section reachable from itself makes XmlSerializer throw on the circular reference.
        ''' </summary>
        Private subSectionsField() As CaseStudySection
        
        Private caseStudyIDField As Long
        
        ''' <summary>
        ''' ParentID and the SubSections nesting record the hierarchy separately; placing a section
        ''' in SubSections does not set its ParentID.
        ''' </summary>
        Private parentIDField As Long
        
        '''<remarks/>
        Public Property CaseStudySectionID() As Long
            Get
                Return Me.caseStudySectionIDField
            End Get
            Set
                Me.caseStudySectionIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Title() As String
            Get
                Return Me.titleField
            End Get
            Set
                Me.titleField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set
                Me.textField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Priority() As Integer
            Get
                Return Me.priorityField
            End Get
            Set
                Me.priorityField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SubSections() As CaseStudySection()
            Get
                Return Me.subSectionsField
            End Get
            Set
                ' Keeps the caller's array reference; adding a section to a tree means replacing
                ' this array, because arrays have a fixed length.
                Me.subSectionsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CaseStudyID() As Long
            Get
                Return Me.caseStudyIDField
            End Get
            Set
                Me.caseStudyIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ParentID() As Long
            Get
                Return Me.parentIDField
            End Get
            Set
                Me.parentIDField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(TestletCaseStudy)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(SimletCaseStudy)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DefaultCaseStudy))>  _
    Partial Public MustInherit Class CaseStudy
        
        ''' <summary>
        ''' MustInherit. A CaseStudy value is always a TestletCaseStudy, DefaultCaseStudy or
        ''' SimletCaseStudy, chosen on reading by the xsi:type marker from the XmlInclude list.
        ''' </summary>
        Private sectionsField() As CaseStudySection
        
        ''' <summary>
        ''' May be Nothing, in which case the Info element is omitted.
        ''' </summary>
        Private infoField As CaseStudyInfo
        
        Private caseStudyIDField As Long
        
        ''' <summary>
        ''' A String, unlike the Long CaseStudyID, so no numeric conversion relates the two.
        ''' </summary>
        Private authorCaseStudyIDField As String
        
        ''' <summary>
        ''' Items are typed Object, so each carries an xsi:type of its runtime type. A boxed Long
        ''' and a boxed Integer are therefore written differently, and reading restores each item as
        ''' its recorded type.
        ''' </summary>
        Private questionIdListField() As Object
        
        ''' <summary>
        ''' Long here but Integer in TestInfo.ExamID; copying this value into that property throws
        ''' OverflowException above 2,147,483,647.
        ''' </summary>
        Private examIDField As Long
        
        Private titleField As String
        
        Private textDynamicField As String
        
        ''' <summary>
        ''' PreviouslyViewed and Completed are independent flags that travel with the content, so
        ''' any case study sent also sends their current values, both False by default.
        ''' </summary>
        Private previouslyViewedField As Boolean
        
        Private completedField As Boolean
        
        '''<remarks/>
        Public Property Sections() As CaseStudySection()
            Get
                Return Me.sectionsField
            End Get
            Set
                Me.sectionsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Info() As CaseStudyInfo
            Get
                Return Me.infoField
            End Get
            Set
                Me.infoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property CaseStudyID() As Long
            Get
                Return Me.caseStudyIDField
            End Get
            Set
                Me.caseStudyIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AuthorCaseStudyID() As String
            Get
                Return Me.authorCaseStudyIDField
            End Get
            Set
                Me.authorCaseStudyIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property QuestionIdList() As Object()
            Get
                Return Me.questionIdListField
            End Get
            Set
                Me.questionIdListField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ExamID() As Long
            Get
                Return Me.examIDField
            End Get
            Set
                Me.examIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Title() As String
            Get
                Return Me.titleField
            End Get
            Set
                Me.titleField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TextDynamic() As String
            Get
                Return Me.textDynamicField
            End Get
            Set
                ' Stored as given; nothing here regenerates the text.
                Me.textDynamicField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PreviouslyViewed() As Boolean
            Get
                Return Me.previouslyViewedField
            End Get
            Set
                Me.previouslyViewedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Completed() As Boolean
            Get
                Return Me.completedField
            End Get
            Set
                Me.completedField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class TestletCaseStudy
        Inherits CaseStudy
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class DefaultCaseStudy
        Inherits CaseStudy
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class SimletCaseStudy
        Inherits CaseStudy
        
        ''' <summary>
        ''' Both strings are stored without validation. Nothing here launches anything or quotes
        ''' arguments, so spaces and quote marks in AppArguments reach their reader unchanged.
        ''' </summary>
        Private appArgumentsField As String
        
        Private appToLaunchField As String
        
        ''' <summary>
        ''' The only member besides the two strings that SimletCaseStudy adds; it is written after
        ''' all inherited CaseStudy elements.
        ''' </summary>
        Private simTypeField As SimulationType
        
        '''<remarks/>
        Public Property AppArguments() As String
            Get
                Return Me.appArgumentsField
            End Get
            Set
                Me.appArgumentsField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AppToLaunch() As String
            Get
                Return Me.appToLaunchField
            End Get
            Set
                Me.appToLaunchField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SimType() As SimulationType
            Get
                Return Me.simTypeField
            End Get
            Set
                Me.simTypeField = value
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://services.example/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class QuestionBankLink
        
        ''' <summary>
        ''' This ID is separate from the pair it records and defaults to 0 when never assigned.
        ''' </summary>
        Private questionBankLinkIDField As Long
        
        ''' <summary>
        ''' Nothing checks QuestionID or ExamBankID, and nothing prevents two links with the same
        ''' pair.
        ''' </summary>
        Private questionIDField As Long
        
        Private examBankIDField As Long
        
        '''<remarks/>
        Public Property QuestionBankLinkID() As Long
            Get
                Return Me.questionBankLinkIDField
            End Get
            Set
                Me.questionBankLinkIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property QuestionID() As Long
            Get
                Return Me.questionIDField
            End Get
            Set
                Me.questionIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ExamBankID() As Long
            Get
                Return Me.examBankIDField
            End Get
            Set
                ' Stores the value as given; a bank ID of 0 is sent like any other.
                Me.examBankIDField = value
            End Set
        End Property
    End Class
    
End Namespace
