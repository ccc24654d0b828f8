' Scans an NSX folder tree and joins what it finds to mapping records, so that each lab folder
' gets a Guid. FindNetSimXItemsInDirectory runs once per exam folder and adds to one shared
' dictionary keyed ExamSku_QuestionID and to one list of folders that lack a QuestionID.
' FindNetSimXPairsFromData then merges those with the NetSimXVO mappings. When two folders in a
' scan share a key, FindNewestItem decides which one is kept.
Imports System.IO
Imports NetSim.AutomatedRegressionTester.Exam.NetSimXVO

Namespace NetSim.AutomatedRegressionTester.Exam
Public Module NetSimXExtensions
    Private ReadOnly Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(NetSimXExtensions))

    Public Class ExcelNsxQuestions
        Public Property Sku As String
        Public Property QuestionID As String
        Public Property AuthorQuestionID As String
        Public Property ExamID As String
    End Class

    Public Class ExcelSimlets
        Public Property Sku As String
        Public Property CaseTitle As String
        Public Property AuthorCaseID As String
        Public Property ExamID As String
        Public Property CaseID As String
        Public Property FolderNameOnDisk As String
    End Class

    ''' <summary>
    ''' Works in three passes. First, each mapping ID gets the folder for its
    ''' ExsimExamSku_QuestionID key, or an empty string. Second, every folder no mapping claimed
    ''' gets a new random Guid. Third, every folder without a QuestionID gets one too. ContainsValue
    ''' is a linear search, so the second pass grows with the product of the folder and pair counts.
    ''' </summary>
    Public Function FindNetSimXPairsFromData(content As IDictionary(Of String, String), nsxItems As IEnumerable(Of NetSimXVO), emptyPairs As IEnumerable(Of String)) As IDictionary(Of Guid, String)
        Dim pairs = New Dictionary(Of Guid, String)()
        For Each item In nsxItems
            If content.ContainsKey(item.ExsimExamSku & "_" & item.QuestionID) Then
                pairs.Add(item.ID, content(item.ExsimExamSku & "_" & item.QuestionID))
            Else
                pairs.Add(item.ID, String.Empty)
            End If
        Next

        For Each item In content.Values
            If pairs.ContainsValue(item) = False Then
                pairs.Add(Guid.NewGuid(), item)
            End If
        Next

        For Each item In emptyPairs
            pairs.Add(Guid.NewGuid, item)
        Next
        Return pairs
    End Function

    ''' <summary>
    ''' Ex. NSEX10E12/Chapt1-1; NSEX20S/p101l112; NSEX10E12/Q2; NSEX10E12/Q21; NSEX10E12/Q25; NSEX20S/incre1a
    ''' </summary>
    ''' <param name="targetDirectory">Exam folder holding the case folders</param>
    ''' <param name="returnTestPairs">Cases that have NetSim and ExSim</param>
    ''' <param name="returnEmptyItems">Folders that had no question ID in setup.ini</param>
    Public Sub FindNetSimXItemsInDirectory(targetDirectory As String, _
                           ByRef returnTestPairs As IDictionary(Of String, String), _
                           ByRef returnEmptyItems As IList(Of String))

        If returnTestPairs Is Nothing Then returnTestPairs = New Dictionary(Of String, String)
        If returnEmptyItems Is Nothing Then returnEmptyItems = New List(Of String)
        Dim caseDirectoryNames() As String
        Try
            ' The exam SKU is the folder's last path segment, found by stripping the parent path
            ' plus a backslash; e.g. C:\nsx\NSEX20S gives NSEX20S.
            Dim examSku = targetDirectory.Replace(Path.GetDirectoryName(targetDirectory) + "\", String.Empty)
            caseDirectoryNames = Directory.GetDirectories(targetDirectory)
            Dim key As String = String.Empty
            For Each item In caseDirectoryNames
                ' Subfolders without setup.ini are skipped entirely and appear in neither output.
                If File.Exists(Path.Combine(item, "setup.ini")) Then
                    If FindQuestionIDInItemDirectory(item, key) Then
                        If returnTestPairs.ContainsKey(examSku & "_" & key) Then
                            ' When two case folders share a question ID, only the one
                            ' FindNewestItem picks is kept.
                            returnTestPairs(examSku & "_" & key) = FindNewestItem(returnTestPairs(examSku & "_" & key), item)
                        Else
                            returnTestPairs.Add(examSku & "_" & key, item)
                        End If
                    Else
                        returnEmptyItems.Add(item)
                        Debug.Print(item)
                    End If
                End If
            Next item
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Function FindNewestItem(itemOne As String, itemTwo As String) As String
        Dim labNameOne As String = Path.GetFileNameWithoutExtension(itemOne)
        Dim labNameTwo As String = Path.GetFileNameWithoutExtension(itemTwo)

        ' This is a plain string comparison of the last path segments, with any text after the
        ' last dot removed, not a numeric one. For example, lab2 beats lab10 because 2 sorts after
        ' 1, and on a tie the second argument wins.
        If labNameOne > labNameTwo Then
            Return itemOne
        Else
            Return itemTwo
        End If
    End Function

    ''' <summary>
    ''' Returns False when QuestionID is empty or reading setup.ini fails; the error is logged.
    ''' </summary>
    Public Function FindQuestionIDInItemDirectory(directory As String, ByRef returnQuestionID As String) As Boolean
        Try
            Dim setupIni As New Ini.IniFile(directory & Path.DirectorySeparatorChar & "setup.ini")
            Dim allSections = setupIni.GetAllKeysInSection("Setup")
            ' The ByRef value is written even when it is empty, so callers must check the return
            ' value before using it.
            returnQuestionID = setupIni.IniReadValue("Setup", "QuestionID")
            Return String.IsNullOrEmpty(returnQuestionID) = False
        Catch ex As Exception
            Log.Error(ex)

        End Try
        Return False
    End Function

End Module
End Namespace
