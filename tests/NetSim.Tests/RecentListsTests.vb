Imports System.IO
Imports System.Xml.Serialization
Imports NetSim

Public Class RecentListsTests
    Implements IDisposable

    Private ReadOnly _File As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xml")

    Public Sub Dispose() Implements IDisposable.Dispose
        If File.Exists(_File) Then File.Delete(_File)
    End Sub

    ''' <summary>
    ''' Written the way the main window saves its recent labs (XmlSerializer of the list's type).
    ''' </summary>
    Private Sub Save(ByVal pList As LimitedObservableCollection(Of RecentLabItem))
        Using writer As New StreamWriter(_File)
            Call New XmlSerializer(pList.GetType()).Serialize(writer, pList)
        End Using
    End Sub

    <Fact>
    Public Sub SavedRecentLabsReadBackInOrder()
        Dim first As New RecentLabItem(Guid.NewGuid(), "Lab 1")
        Dim second As New RecentLabItem(Guid.NewGuid(), "Lab 2")
        Dim list As New LimitedObservableCollection(Of RecentLabItem)
        list.Enqueue(first)
        list.Enqueue(second)
        Save(list)

        Dim read = RecentLabItem.ReturnRecentLabItemsFromXmlFile(_File)
        Assert.Equal({second.ID, first.ID}, read.Select(Function(i) i.ID).ToArray())
        Assert.Equal("Lab 2", read(0).Name)
    End Sub

    ''' <summary>
    ''' A lab launched again moves to the front without growing the list; a new one beyond the
    ''' limit pushes out the oldest.
    ''' </summary>
    <Fact>
    Public Sub ListKeepsMostRecentFirstWithinItsLimit()
        Dim labs = Enumerable.Range(1, 3).Select(Function(i) New RecentLabItem(Guid.NewGuid(), "Lab " & i)).ToList()
        Dim list As New LimitedObservableCollection(Of RecentLabItem)(2)
        list.Enqueue(labs(0))
        list.Enqueue(labs(1))
        list.Enqueue(New RecentLabItem(labs(0).ID, "same lab"))
        Assert.Equal({labs(0).ID, labs(1).ID}, list.Select(Function(i) i.ID).ToArray())

        list.Enqueue(labs(2))
        Assert.Equal({labs(2).ID, labs(0).ID}, list.Select(Function(i) i.ID).ToArray())
    End Sub

    <Fact>
    Public Sub MissingOrDamagedFileGivesAnEmptyList()
        Assert.Empty(RecentLabItem.ReturnRecentLabItemsFromXmlFile(_File))
        File.WriteAllText(_File, "<ArrayOfRecentLabItem><RecentLabItem>")
        Assert.Empty(RecentLabItem.ReturnRecentLabItemsFromXmlFile(_File))
    End Sub

End Class
