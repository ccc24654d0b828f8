Namespace nsEngine
''' <summary>
''' The list the OSPF code hands around: OrderedList or UnorderedList, 0-based.
''' </summary>
Public Interface IList
    ReadOnly Property Count() As Integer
    ReadOnly Property Item(ByVal pIndex As Integer) As Object
    Sub Add(ByRef pItem As Object)
    Function Remove(ByRef pToRemove As Object) As Boolean
    Sub RemoveAt(ByVal pIndex As Integer)
End Interface
End Namespace
