Imports System

'This represents a database object
<Serializable()>
Public Class nsDBDescriptor : Implements IEquatable(Of nsDBDescriptor)
    'So I need a way to positively identify an object as having been changed
    'The guid is the object ID
    Public Property ID As Guid = Nothing
    'while the timestamp is the last time it was changed.
    Public Property LastChanged As Int64 = Nothing

    Public Sub New()

    End Sub

    Public Sub New(ByVal pID As Guid, ByVal pLastChanged As Int64)
        Me.ID = pID
        Me.LastChanged = pLastChanged
    End Sub

    ''' <summary>
    ''' Object.GetHashCode is not overridden, so hashed collections need nsDbDescriptorComparer
    ''' for equal descriptors to match.
    ''' </summary>
    Public Overloads Function Equals(other As nsDBDescriptor) As Boolean Implements IEquatable(Of nsDBDescriptor).Equals
        ' other must not be Nothing.
        If Me.ID = other.ID And Me.LastChanged = other.LastChanged Then
            Return True
        Else
            Return False
        End If
    End Function

End Class


' Custom comparer for the nsDBDescriptor class
Public Class nsDbDescriptorComparer
    Implements IEqualityComparer(Of nsDBDescriptor)
    ' Descriptors are equal if their ID and last changed value are equal.
    Public Overloads Function Equals(ByVal x As nsDBDescriptor, ByVal y As nsDBDescriptor) As Boolean _
        Implements IEqualityComparer(Of nsDBDescriptor).Equals
        ' A Guid always converts to the same text, so comparing the ID strings gives the same
        ' result as comparing the Guids.
        Return String.Equals(x.ID.ToString, y.ID.ToString, StringComparison.InvariantCultureIgnoreCase) AndAlso x.LastChanged = y.LastChanged
    End Function

    ' If Equals() returns true for a pair of objects, GetHashCode must return
    ' the same value for these objects.
    Public Overloads Function GetHashCode(ByVal obj As nsDBDescriptor) As Integer Implements IEqualityComparer(Of nsDBDescriptor).GetHashCode
        ' Hashes the same two values Equals compares, joined as the ID text, "::", then the
        ' stamp text.
        Return (obj.ID.ToString + "::" + obj.LastChanged.ToString).GetHashCode
    End Function
End Class
