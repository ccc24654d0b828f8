' Holds at most two endpoints plus a version and a description. TryAdd and TryRemove build a
' temporary Endpoint from the three strings and compare it with the stored ones through
' Endpoint.Equals, reporting the outcome as a Boolean instead of throwing.
Namespace Api
    Public Class EndpointCollection
        Private mEndpoints As List(Of Endpoint)
        Private mDescription As String
        Private Const MaxEndpoints As Integer = 2

        Public Sub New()
            mEndpoints = New List(Of Endpoint)()
        End Sub

        Public Shared ReadOnly Property Limit As Integer
            Get
                Return MaxEndpoints
            End Get
        End Property

        ''' <summary>
        ''' Returns the live list itself, so entries added through it skip the limit and duplicate
        ''' checks made in TryAdd.
        ''' </summary>
        Public ReadOnly Property Endpoints As List(Of Endpoint)
            Get
                Return mEndpoints
            End Get
        End Property

        ''' <summary>
        ''' The export version ("ip flow-export version").
        ''' </summary>
        Public Property Version As String

        Public Property Description As String
            Get
                Return mDescription
            End Get
            Set(ByVal value As String)
                mDescription = value
            End Set
        End Property

        Public Function TryAdd(ByVal ipAddress As String, ByVal portNumber As String, ByVal transportProtocol As String) As Boolean
            Dim isDuplicate As Boolean = False
            ' A full list is rejected before any comparison: with two endpoints stored, a third
            ' TryAdd returns False whether or not it matches an existing one.
            If mEndpoints.Count < MaxEndpoints Then
                Dim newEndpoint As New Endpoint(ipAddress, portNumber, transportProtocol)
                For Each existing As Endpoint In mEndpoints
                    If newEndpoint.Equals(existing) Then
                        isDuplicate = True
                        Exit For
                    End If
                Next
                If Not isDuplicate Then
                    mEndpoints.Add(newEndpoint)
                    Return True
                End If
            End If
            Return False
        End Function

        Public Function TryRemove(ByVal ipAddress As String, ByVal portNumber As String, ByVal transportProtocol As String) As Boolean
            Dim target As New Endpoint(ipAddress, portNumber, transportProtocol)
            For Each existing As Endpoint In mEndpoints
                If target.Equals(existing) Then
                    ' Return follows the Remove at once, so the enumerator is never advanced after
                    ' the list has changed.
                    mEndpoints.Remove(existing)
                    Return True
                End If
            Next
            Return False
        End Function
    End Class
End Namespace
