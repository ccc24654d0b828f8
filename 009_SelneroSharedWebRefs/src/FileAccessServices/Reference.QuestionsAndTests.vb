' Defines the data shapes exchanged with a file-access web service, along with the argument
' objects that its asynchronous calls complete with. The first group are XML-serializable classes:
' Test gathers Category, Question and related arrays, and Question is the root of a hierarchy of
' question kinds. XmlInclude attributes on Question, Category, SingleSelectQuestion,
' FillInTheBlankQuestion and Test register the derived kinds, so XmlSerializer can write and read
' them through base-typed slots. Every read/write property only stores or returns a private
' backing field with no checks, so any consistency between IDs, arrays and flags is left to
' callers. The second group holds a finished call's results array, error, cancellation flag and
' user state, and each Result property raises a stored error or cancellation before casting the
' first result; Option Strict Off lets such casts and any implicit narrowing compile, so
' mismatches surface only at run time.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace FileAccessServices
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class Sibling
        
        ''' <summary>
        ''' Sibling carries three independent Long values. Nothing ties its QuestionID to the
        ''' Question whose Siblings array holds it, so all three start at 0 and remain 0 after
        ''' deserialization when their elements are absent.
        ''' </summary>
        Private questionIDField As Long
        
        Private siblingValueField As Long
        
        Private siblingIDField As Long
        
        ''' <summary>
        ''' None of these properties has an XmlElement attribute, so XmlSerializer uses the property
        ''' name as the element name; renaming a property changes the XML it reads and writes.
        ''' </summary>
        Public Property QuestionID() As Long
            Get
                ' Any Long is returned as stored, including 0 and negatives, because the setter
                ' below accepts everything.
                Return Me.questionIDField
            End Get
            Set
                Me.questionIDField = value
            End Set
        End Property
        
        Public Property SiblingValue() As Long
            Get
                Return Me.siblingValueField
            End Get
            Set
                Me.siblingValueField = value
            End Set
        End Property
        
        Public Property SiblingID() As Long
            Get
                Return Me.siblingIDField
            End Get
            Set
                Me.siblingIDField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(DragAndDropQuestion)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(TestSimQuestion)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WebSingleSelectQuestion)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(NetSimXv7Question)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(SmartQuestion)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WebQuestion)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(CustomSimQuestion)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WebFillInTheBlankQuestion)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(NewDragAndDropQuestion)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(SingleSelectQuestion)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(FillInTheBlankQuestion))>  _
    Partial Public Class Question
        
        ''' <summary>
        ''' The eleven XmlInclude entries on Question let XmlSerializer write a derived instance
        ''' with an xsi:type marker and rebuild the right subclass, for example inside
        ''' Test.Questions. A new Question subclass that is not listed here fails to serialize when
        ''' it is held as Question. WebSingleSelectQuestion and WebFillInTheBlankQuestion are listed
        ''' here and also on their direct parents.
        ''' </summary>
        Private examIDField As Long
        
        ''' <summary>
        ''' Diagrams, Exhibits, Siblings, QuestionBankLinks and Answers stay Nothing until they are
        ''' set, and they also stay Nothing after deserialization when their element is missing, so
        ''' callers must test for Nothing before looping.
        ''' </summary>
        Private diagramsField() As Diagram
        
        Private exhibitsField() As Exhibit
        
        Private siblingsField() As Sibling
        
        Private questionBankLinksField() As QuestionBankLink
        
        ''' <summary>
        ''' AuthorQuestionID, RealID and QuestionID are three separate identifiers, and none is
        ''' derived from another; keeping them consistent is up to the code that fills them.
        ''' </summary>
        Private authorQuestionIDField As String
        
        ''' <summary>
        ''' Defaults to False. As a public property it is serialized with the rest of the question,
        ''' so a saved or transmitted question keeps its review mark.
        ''' </summary>
        Private markedForReviewField As Boolean
        
        Private referenceField As String
        
        Private onlineTutorField As String
        
        Private sKUField As String
        
        Private productIDField As String
        
        Private explanationField As String
        
        ''' <summary>
        ''' This Type string is independent of the object's runtime class, and nothing here keeps
        ''' the two in agreement; a SingleSelectQuestion instance can carry any Type text.
        ''' </summary>
        Private typeField As String
        
        Private realIDField As Long
        
        Private questionIDField As Long
        
        ''' <summary>
        ''' XmlSerializer builds a new object for each occurrence, so after a round trip this
        ''' Category is not the same instance as the entry with the same CategoryID in
        ''' Test.Categories. The same applies to CaseStudy, SubType and ScoringGroup. Compare these
        ''' by ID rather than by reference.
        ''' </summary>
        Private categoryField As Category
        
        Private caseStudyField As CaseStudy
        
        Private subTypeField As QuestionSubType
        
        ''' <summary>
        ''' Any Integer is accepted, including 0 and negatives; no ordering or range is enforced
        ''' here.
        ''' </summary>
        Private priorityGroupField As Integer
        
        Private scoringGroupField As WeightedScoringGroup
        
        ''' <summary>
        ''' NumTasksToComplete and NumTasksUserCompleted are stored separately. Nothing keeps the
        ''' completed count at or below the target, so values such as 3 to complete and 5 completed
        ''' are both accepted as given.
        ''' </summary>
        Private numTasksToCompleteField As Integer
        
        Private numTasksUserCompletedField As Integer
        
        Private answersField() As Answer
        
        ''' <summary>
        ''' Holds the question wording. It is Nothing until it is assigned, or when the serialized
        ''' data omits it.
        ''' </summary>
        Private textField As String
        
        ''' <summary>
        ''' ExamID also appears on Category and Test. No code here checks that a question's ExamID
        ''' matches the Test that contains it.
        ''' </summary>
        Public Property ExamID() As Long
            Get
                Return Me.examIDField
            End Get
            Set
                Me.examIDField = value
            End Set
        End Property
        
        Public Property Diagrams() As Diagram()
            Get
                ' Returns the stored array itself rather than a copy, so element changes a caller
                ' makes are visible through this Question.
                Return Me.diagramsField
            End Get
            Set
                ' Keeps the caller's array reference, so later edits the caller makes to that
                ' array also change this Question.
                Me.diagramsField = value
            End Set
        End Property
        
        Public Property Exhibits() As Exhibit()
            Get
                Return Me.exhibitsField
            End Get
            Set
                Me.exhibitsField = value
            End Set
        End Property
        
        Public Property Siblings() As Sibling()
            Get
                ' Siblings is read and written as a whole array. Adding one Sibling means building
                ' a longer array and assigning it back here.
                Return Me.siblingsField
            End Get
            Set
                Me.siblingsField = value
            End Set
        End Property
        
        Public Property QuestionBankLinks() As QuestionBankLink()
            Get
                Return Me.questionBankLinksField
            End Get
            Set
                Me.questionBankLinksField = value
            End Set
        End Property
        
        Public Property AuthorQuestionID() As String
            Get
                Return Me.authorQuestionIDField
            End Get
            Set
                Me.authorQuestionIDField = value
            End Set
        End Property
        
        Public Property MarkedForReview() As Boolean
            Get
                ' A plain field read. The value changes only through the setter or through
                ' deserialization.
                Return Me.markedForReviewField
            End Get
            Set
                Me.markedForReviewField = value
            End Set
        End Property
        
        Public Property Reference() As String
            Get
                Return Me.referenceField
            End Get
            Set
                Me.referenceField = value
            End Set
        End Property
        
        Public Property OnlineTutor() As String
            Get
                Return Me.onlineTutorField
            End Get
            Set
                Me.onlineTutorField = value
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
        
        Public Property ProductID() As String
            Get
                Return Me.productIDField
            End Get
            Set
                Me.productIDField = value
            End Set
        End Property
        
        Public Property Explanation() As String
            Get
                Return Me.explanationField
            End Get
            Set
                Me.explanationField = value
            End Set
        End Property
        
        Public Property Type() As String
            Get
                ' The string is returned as stored. An empty string and Nothing are distinct here,
                ' and XmlSerializer may write them differently.
                Return Me.typeField
            End Get
            Set
                Me.typeField = value
            End Set
        End Property
        
        Public Property RealID() As Long
            Get
                Return Me.realIDField
            End Get
            Set
                Me.realIDField = value
            End Set
        End Property
        
        Public Property QuestionID() As Long
            Get
                ' QuestionID is Long, while Test.CurrentQuestionID is Integer; see that field for
                ' the range consequence.
                Return Me.questionIDField
            End Get
            Set
                Me.questionIDField = value
            End Set
        End Property
        
        Public Property Category() As Category
            Get
                ' Returns the shared Category reference, so editing its fields through this
                ' property also changes it for any other holder of the same instance.
                Return Me.categoryField
            End Get
            Set
                Me.categoryField = value
            End Set
        End Property
        
        Public Property CaseStudy() As CaseStudy
            Get
                Return Me.caseStudyField
            End Get
            Set
                Me.caseStudyField = value
            End Set
        End Property
        
        Public Property SubType() As QuestionSubType
            Get
                Return Me.subTypeField
            End Get
            Set
                Me.subTypeField = value
            End Set
        End Property
        
        Public Property PriorityGroup() As Integer
            Get
                Return Me.priorityGroupField
            End Get
            Set
                Me.priorityGroupField = value
            End Set
        End Property
        
        Public Property ScoringGroup() As WeightedScoringGroup
            Get
                Return Me.scoringGroupField
            End Get
            Set
                Me.scoringGroupField = value
            End Set
        End Property
        
        Public Property NumTasksToComplete() As Integer
            Get
                ' No derived value such as remaining tasks is stored. A caller computes it, for
                ' example 5 to complete minus 2 completed gives 3.
                Return Me.numTasksToCompleteField
            End Get
            Set
                Me.numTasksToCompleteField = value
            End Set
        End Property
        
        Public Property NumTasksUserCompleted() As Integer
            Get
                Return Me.numTasksUserCompletedField
            End Get
            Set
                Me.numTasksUserCompletedField = value
            End Set
        End Property
        
        Public Property Answers() As Answer()
            Get
                ' Answers has the same array-sharing behavior as Diagrams; the getter and setter
                ' never copy.
                Return Me.answersField
            End Get
            Set
                Me.answersField = value
            End Set
        End Property
        
        Public Property Text() As String
            Get
                Return Me.textField
            End Get
            Set
                Me.textField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class Exhibit
        
        ''' <summary>
        ''' FileName is kept as given; no path, extension or existence check is made here.
        ''' </summary>
        Private fileNameField As String
        
        Private questionIDField As Long
        
        ''' <summary>
        ''' ExhibitID and QuestionID are independent Longs. An Exhibit held in Question.Exhibits is
        ''' not forced to carry that question's QuestionID.
        ''' </summary>
        Private exhibitIDField As Long
        
        Public Property FileName() As String
            Get
                Return Me.fileNameField
            End Get
            Set
                Me.fileNameField = value
            End Set
        End Property
        
        Public Property QuestionID() As Long
            Get
                Return Me.questionIDField
            End Get
            Set
                Me.questionIDField = value
            End Set
        End Property
        
        Public Property ExhibitID() As Long
            Get
                Return Me.exhibitIDField
            End Get
            Set
                Me.exhibitIDField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(SmartCategory))>  _
    Partial Public Class Category
        
        ''' <summary>
        ''' The XmlInclude for SmartCategory lets a Category-typed slot, such as Question.Category
        ''' or Test.Categories, round-trip a SmartCategory instance.
        ''' </summary>
        Private examIDField As Long
        
        Private categoryIDField As Long
        
        ''' <summary>
        ''' Number is stored apart from CategoryID, so two categories may share a Number or differ
        ''' from their ID; nothing here enforces uniqueness.
        ''' </summary>
        Private numberField As Long
        
        Private nameField As String
        
        ''' <summary>
        ''' Weight is a Double with no range check, so 0, negatives and values above 1 are all
        ''' accepted. Any normalization, such as dividing by the sum of weights, happens outside
        ''' this class.
        ''' </summary>
        Private weightField As Double
        
        Public Property ExamID() As Long
            Get
                Return Me.examIDField
            End Get
            Set
                Me.examIDField = value
            End Set
        End Property
        
        Public Property CategoryID() As Long
            Get
                Return Me.categoryIDField
            End Get
            Set
                Me.categoryIDField = value
            End Set
        End Property
        
        Public Property Number() As Long
            Get
                Return Me.numberField
            End Get
            Set
                Me.numberField = value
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
        
        Public Property Weight() As Double
            Get
                ' Returns the Double exactly as stored. A missing element deserializes to 0.0.
                Return Me.weightField
            End Get
            Set
                Me.weightField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class SmartCategory
        Inherits Category
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WebSingleSelectQuestion))>  _
    Partial Public Class SingleSelectQuestion
        Inherits Question
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class WebSingleSelectQuestion
        Inherits SingleSelectQuestion
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(WebFillInTheBlankQuestion))>  _
    Partial Public Class FillInTheBlankQuestion
        Inherits Question
        
        ''' <summary>
        ''' StudentAnswer is the only member that FillInTheBlankQuestion adds to Question. It is
        ''' Nothing until set, and it is serialized with the question, so a saved question keeps the
        ''' typed answer.
        ''' </summary>
        Private studentAnswerField As String
        
        Public Property StudentAnswer() As String
            Get
                ' No trimming or case folding happens here. Any comparison rule for the answer
                ' lives in the caller.
                Return Me.studentAnswerField
            End Get
            Set
                Me.studentAnswerField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class WebFillInTheBlankQuestion
        Inherits FillInTheBlankQuestion
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class CustomSimQuestion
        Inherits Question
        
        ''' <summary>
        ''' CustomSimQuestion, TestSimQuestion and NetSimXv7Question each declare their own
        ''' IsAnswered and CurrentCachedAnswerStatus rather than inheriting them. Code that reads
        ''' these flags through a Question reference must test for each concrete type.
        ''' </summary>
        Private isAnsweredField As Boolean
        
        ''' <summary>
        ''' Arguments and AppToLaunch are stored verbatim. No quoting, escaping or validation is
        ''' applied here.
        ''' </summary>
        Private argumentsField As String
        
        Private appToLaunchField As String
        
        ''' <summary>
        ''' Holds a CachedAnswerStatus value next to the IsAnswered flag. The two are set
        ''' independently, and nothing here derives one from the other.
        ''' </summary>
        Private currentCachedAnswerStatusField As CachedAnswerStatus
        
        Public Property IsAnswered() As Boolean
            Get
                ' Defaults to False for a new instance, and also when the IsAnswered element is
                ' absent from deserialized data.
                Return Me.isAnsweredField
            End Get
            Set
                Me.isAnsweredField = value
            End Set
        End Property
        
        Public Property Arguments() As String
            Get
                Return Me.argumentsField
            End Get
            Set
                Me.argumentsField = value
            End Set
        End Property
        
        Public Property AppToLaunch() As String
            Get
                Return Me.appToLaunchField
            End Get
            Set
                Me.appToLaunchField = value
            End Set
        End Property
        
        Public Property CurrentCachedAnswerStatus() As CachedAnswerStatus
            Get
                ' Returned as stored. Updating it does not change IsAnswered.
                Return Me.currentCachedAnswerStatusField
            End Get
            Set
                Me.currentCachedAnswerStatusField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class TestSimQuestion
        Inherits Question
        
        ''' <summary>
        ''' Same pair of members as CustomSimQuestion, but declared again on this class, so the two
        ''' types share no common property through which both can be reached.
        ''' </summary>
        Private isAnsweredField As Boolean
        
        Private currentCachedAnswerStatusField As CachedAnswerStatus
        
        Public Property IsAnswered() As Boolean
            Get
                ' False unless explicitly set or read from serialized data.
                Return Me.isAnsweredField
            End Get
            Set
                Me.isAnsweredField = value
            End Set
        End Property
        
        Public Property CurrentCachedAnswerStatus() As CachedAnswerStatus
            Get
                Return Me.currentCachedAnswerStatusField
            End Get
            Set
                Me.currentCachedAnswerStatusField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class SmartQuestion
        Inherits Question
        
        ''' <summary>
        ''' LastAsked is a Date value type, so a question never asked still holds Date.MinValue
        ''' rather than Nothing; callers must treat that value as "never".
        ''' </summary>
        Private lastAskedField As Date
        
        ''' <summary>
        ''' NumberOfTimesAsked and NumberOfTimesCorrect are independent Integers. Nothing keeps
        ''' correct at or below asked, and a caller dividing correct by asked must handle asked = 0
        ''' first.
        ''' </summary>
        Private numberOfTimesAskedField As Integer
        
        Private numberOfTimesCorrectField As Integer
        
        Public Property LastAsked() As Date
            Get
                Return Me.lastAskedField
            End Get
            Set
                Me.lastAskedField = value
            End Set
        End Property
        
        Public Property NumberOfTimesAsked() As Integer
            Get
                Return Me.numberOfTimesAskedField
            End Get
            Set
                ' Accepts any Integer. Incrementing beyond Integer.MaxValue raises
                ' OverflowException under default checked arithmetic.
                Me.numberOfTimesAskedField = value
            End Set
        End Property
        
        Public Property NumberOfTimesCorrect() As Integer
            Get
                Return Me.numberOfTimesCorrectField
            End Get
            Set
                Me.numberOfTimesCorrectField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class NetSimXv7Question
        Inherits Question
        
        ''' <summary>
        ''' A third separate copy of the IsAnswered and CurrentCachedAnswerStatus pair, with the
        ''' same independence between the two members.
        ''' </summary>
        Private isAnsweredField As Boolean
        
        Private currentCachedAnswerStatusField As CachedAnswerStatus
        
        Public Property IsAnswered() As Boolean
            Get
                ' Defaults to False.
                Return Me.isAnsweredField
            End Get
            Set
                Me.isAnsweredField = value
            End Set
        End Property
        
        Public Property CurrentCachedAnswerStatus() As CachedAnswerStatus
            Get
                Return Me.currentCachedAnswerStatusField
            End Get
            Set
                Me.currentCachedAnswerStatusField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class WebQuestion
        Inherits Question
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class NewDragAndDropQuestion
        Inherits Question
        
        ''' <summary>
        ''' Choices stays Nothing until set or deserialized with its element present. An empty array
        ''' is different from Nothing.
        ''' </summary>
        Private choicesField() As DragAndDropChoice
        
        Public Property Choices() As DragAndDropChoice()
            Get
                ' Returns the stored array itself, so element changes are shared with this
                ' question.
                Return Me.choicesField
            End Get
            Set
                Me.choicesField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class DragAndDropQuestion
        Inherits Question
        
        ''' <summary>
        ''' The INI file name is kept as plain text. Nothing here opens, checks or resolves it.
        ''' </summary>
        Private iNIFileToLoadField As String
        
        Public Property INIFileToLoad() As String
            Get
                Return Me.iNIFileToLoadField
            End Get
            Set
                Me.iNIFileToLoadField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Survey))>  _
    Partial Public Class Test
        
        ''' <summary>
        ''' Test is the root object that holds a whole exam. Its XmlInclude for Survey lets a
        ''' Test-typed slot round-trip a Survey. ExamID here is not checked against the ExamID
        ''' values of the contained questions or categories.
        ''' </summary>
        Private examIDField As Long
        
        ''' <summary>
        ''' Categories, Questions, Cases, QuestionSubTypes and WeightedScoringGroups are parallel
        ''' pools. A Question's Category or CaseStudy after deserialization is a separate object
        ''' from the matching pool entry, so callers link them by ID.
        ''' </summary>
        Private categoriesField() As Category
        
        ''' <summary>
        ''' Typed as Question(), so each element may be any of the question subclasses that Question
        ''' registers with XmlInclude.
        ''' </summary>
        Private questionsField() As Question
        
        Private casesField() As CaseStudy
        
        Private questionSubTypesField() As QuestionSubType
        
        Private weightedScoringGroupsField() As WeightedScoringGroup
        
        ''' <summary>
        ''' Info is a single reference and is Nothing until set.
        ''' </summary>
        Private infoField As TestInfo
        
        ''' <summary>
        ''' CurrentQuestionID is Integer while Question.QuestionID is Long. Under Option Strict Off,
        ''' assigning a Long above 2,147,483,647 compiles but throws OverflowException at run time.
        ''' </summary>
        Private currentQuestionIDField As Integer
        
        ''' <summary>
        ''' TestGrade is a Double with no range rule here. Whatever scale the caller uses, such as 0
        ''' to 1 or 0 to 100, is not enforced.
        ''' </summary>
        Private testGradeField As Double
        
        Public Property ExamID() As Long
            Get
                Return Me.examIDField
            End Get
            Set
                Me.examIDField = value
            End Set
        End Property
        
        Public Property Categories() As Category()
            Get
                Return Me.categoriesField
            End Get
            Set
                Me.categoriesField = value
            End Set
        End Property
        
        Public Property Questions() As Question()
            Get
                ' Returns the stored array. Reordering or replacing its elements changes this Test
                ' directly.
                Return Me.questionsField
            End Get
            Set
                Me.questionsField = value
            End Set
        End Property
        
        Public Property Cases() As CaseStudy()
            Get
                Return Me.casesField
            End Get
            Set
                Me.casesField = value
            End Set
        End Property
        
        Public Property QuestionSubTypes() As QuestionSubType()
            Get
                Return Me.questionSubTypesField
            End Get
            Set
                Me.questionSubTypesField = value
            End Set
        End Property
        
        Public Property WeightedScoringGroups() As WeightedScoringGroup()
            Get
                Return Me.weightedScoringGroupsField
            End Get
            Set
                Me.weightedScoringGroupsField = value
            End Set
        End Property
        
        Public Property Info() As TestInfo
            Get
                Return Me.infoField
            End Get
            Set
                Me.infoField = value
            End Set
        End Property
        
        Public Property CurrentQuestionID() As Integer
            Get
                Return Me.currentQuestionIDField
            End Get
            Set
                ' Accepts any Integer, and no check confirms that a matching question exists in
                ' Questions.
                Me.currentQuestionIDField = value
            End Set
        End Property
        
        Public Property TestGrade() As Double
            Get
                ' Stored as given; nothing here recomputes TestGrade from the questions.
                Return Me.testGradeField
            End Get
            Set
                Me.testGradeField = value
            End Set
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://services.selnero.com/StandAloneTestEngineServices/FileAccess")>  _
    Partial Public Class Survey
        Inherits Test
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class getLastModifiedCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the raw results array of the completed call. The Result property reads only index
        ''' 0.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The constructor is Friend, so only code in the same assembly can build these arguments.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base class stores the error, the cancellation flag and the user state.
            ' RaiseExceptionIfNecessary later reads them.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Must run before the results are read. It throws InvalidOperationException if the
                ' call was cancelled, and TargetInvocationException wrapping the stored error if
                ' the call failed, so a failed call never reaches the cast.
                Me.RaiseExceptionIfNecessary
                ' CType from Object uses VB's runtime conversion, so a boxed non-String value is
                ' converted to its text rather than rejected, and Nothing stays Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class getLastModifiedByInventoryIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same layout as getLastModifiedCompletedEventArgs: one results array, read only at index
        ''' 0.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Reading Result on a cancelled or failed call throws here, so handlers should
                ' check Error and Cancelled first.
                Me.RaiseExceptionIfNecessary
                ' An empty results array would throw IndexOutOfRangeException at this index; the
                ' conversion itself turns Nothing into Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class isQuestionLiveCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The results array is kept by reference, not copied.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' Converting Nothing to Boolean yields False, so a missing value is
                ' indistinguishable from a real False answer.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class getQuestionCountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Backing array for the count result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                ' VB's conversion maps Nothing to 0 and can parse a string, so a stored "12"
                ' becomes 12. A non-numeric string throws InvalidCastException.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class getQuestionCountByInventoryIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same pattern, for the count keyed by inventory ID.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Integer
            Get
                ' Result is re-evaluated on every read. Each access repeats this check and the
                ' conversion, with no caching.
                Me.RaiseExceptionIfNecessary
                ' Nothing converts to 0 here as well, so a count of 0 and an absent result look
                ' the same.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class getExamBreakdownCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds a DataSet result inside the generic results array.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As System.Data.DataSet
            Get
                Me.RaiseExceptionIfNecessary
                ' A reference conversion: the same DataSet object is returned on every read, so
                ' changes made by one reader are seen by the next.
                Return CType(Me.results(0),System.Data.DataSet)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class isUpdateAvailableCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Backing array for the update-availability flag.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary
                ' As with the other Boolean results, Nothing converts to False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class findMissingDiagramsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds a Diagram array result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Diagram()
            Get
                Me.RaiseExceptionIfNecessary
                ' The array is cast, not copied, so Nothing stays Nothing and every read returns
                ' the same array.
                Return CType(Me.results(0),Diagram())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class findMissingExhibitsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds an Exhibit array result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Exhibit()
            Get
                Me.RaiseExceptionIfNecessary
                ' The same cast applies; callers must allow for Nothing as well as an empty array.
                Return CType(Me.results(0),Exhibit())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class getAuthorsTestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds a Test result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Test
            Get
                Me.RaiseExceptionIfNecessary
                ' Because Test registers Survey with XmlInclude, the object returned here may be a
                ' Survey at run time.
                Return CType(Me.results(0),Test)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class retrieveCompressedTestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds a Byte array result.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns the stored array itself; if a caller changes its bytes, every later read
                ' of Result sees the change.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class retrieveCompressedTestLoggableCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Same Byte array pattern as retrieveCompressedTestCompletedEventArgs.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' Nothing passes through unchanged. Any other non-Byte() object throws
                ' InvalidCastException.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class RetrieveExamCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Byte array result for the exam retrieval call.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' Called after the error check, so a cancelled call throws before this cast runs.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class updateCompressedTestCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Byte array result for the compressed test update call.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' The same index-0 read and array cast as the other Byte array results.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class updateCompressedTestLoggableCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Byte array result for the loggable update call.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns the shared array reference without copying.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class UpdateExamCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Byte array result for the exam update call.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                ' As everywhere above, the cast runs only once RaiseExceptionIfNecessary has
                ' returned without throwing.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
End Namespace
