Namespace nsEngine
    Partial Friend Class MultilinkInterface
        ''' <summary>
        ''' Seconds since the member came up, 0 for an inactive member and -1 for an interface that
        ''' is not a member.
        ''' </summary>
        Public Function GetInterfaceMembersUpTime(ByVal interfaceID As Integer) As Double
            Dim position As Integer = _InterfaceMemberIDs.IndexOf(interfaceID)
            If position = 0 Then Return -1
            Dim enabledTime As Integer = _InterfaceMembersEnabledTimes.Item(position)
            If enabledTime > 0 Then Return UnixTimeStamp() - enabledTime
            Return 0
        End Function

        ''' <summary>
        ''' One of the active members, picked at random so traffic spreads over the bundle; -1 when
        ''' no member is active.
        ''' </summary>
        Public Function GetActiveMemberInterfaceID() As Integer
            Dim active As New List(Of Integer)
            For position As Integer = 1 To _InterfaceMemberIDs.Count
                If _InterfaceMembersEnabledTimes.Item(position) > 0 Then active.Add(_InterfaceMemberIDs.Item(position))
            Next
            If active.Count = 0 Then Return -1
            Return active(CInt(Int(Rnd() * active.Count)))
        End Function

        ''' <summary>
        ''' Marks the member inactive; it stays in the bundle.
        ''' </summary>
        Public Sub DisableMember(ByVal interfaceID As Integer)
            Dim position As Integer = _InterfaceMemberIDs.IndexOf(interfaceID)
            If position > 0 Then _InterfaceMembersEnabledTimes.ReplaceAt(position, 0)
        End Sub
    End Class
End Namespace
