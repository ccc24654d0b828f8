Namespace NetSim.AutomatedRegressionTester.Exam
''' <summary>
''' Represents one instance of an NSX test.  This can be a scenario or a simlet or a question.
''' </summary>
Public Class NetSimXVO
    ''' <summary>
    ''' ID is the key NsxContentManager uses to find this item's lab folder.
    ''' </summary>
    Public Property ID As Guid
    ''' <summary>
    ''' Ex. NS10SU, NA11SU, EX20G
    ''' </summary>
    Public Property NetSimProductSku As String
    ''' <summary>
    ''' Ex. Q35, Chapt1-1, frame101, link 212 0r incre2a
    ''' </summary>
    Public Property QuestionID As String
    ''' <summary>
    ''' Ex. NSEX10E12 or NSEX20S
    ''' </summary>
    Public Property ExsimExamSku As String
    ''' <summary>
    ''' natTrans.artf
    ''' </summary>
    Public Property TestScriptName As String
    Public Property ExsimPaths As List(Of String)

    ''' <summary>
    ''' ExsimPaths starts as an empty list, so callers can add to it without a null check.
    ''' </summary>
    Public Sub New()
        ExsimPaths = New List(Of String)
    End Sub
End Class

End Namespace
