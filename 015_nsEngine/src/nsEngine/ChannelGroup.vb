' Describes a channel group by its mode and number, plus a set of member interface numbers kept in
' a 1-based array sized to a separate counter. Adding, removing and testing membership all scan
' that array linearly.
Namespace nsEngine
Public Class ChannelGroupMode
    Enum eChannelGroupModeType
        emActive = 1
        emAuto = 2
        emDesirable = 3
        [On] = 4
        emPassive = 5
    End Enum
    Public Property NonSilent As Boolean
End Class
Public Class ChannelGroup
    Implements IChannelGroup

    Public Property Mode As ChannelGroupMode Implements IChannelGroup.Mode

    Public Property Number As Integer Implements IChannelGroup.Number

    ''' <summary>
    ''' Slot 0 is never used; entries live at 1..mInterfacesCount, and the array stays Nothing until
    ''' the first add, which every loop tolerates because it runs 1 To 0 when empty.
    ''' </summary>
    Private mInterfaces() As Integer
    Private mInterfacesCount As Integer

    Public Sub AddInterface(ByVal pInterfaceNumber As Integer)
        If Not IsInterfaceInChannelGroup(pInterfaceNumber) Then
            mInterfacesCount = mInterfacesCount + 1
            ReDim Preserve mInterfaces(mInterfacesCount)
            mInterfaces(mInterfacesCount) = pInterfaceNumber
        End If
    End Sub

    Public Sub RemoveInterface(ByVal pInterfaceNumber As Integer)
        Dim Index, loopindex As Integer
        If IsInterfaceInChannelGroup(pInterfaceNumber) Then
            For loopindex = 1 To mInterfacesCount Step 1
                If mInterfaces(loopindex) = pInterfaceNumber Then
                    Index = loopindex
                    Exit For
                End If
            Next

        End If
        If Index > 0 Then
            ' Shifts later entries left over the removed slot, then shrinks the array: with 5, 7,
            ' 9 stored, removing 7 leaves 5, 9 and a count of 2.
            For loopindex = Index To mInterfacesCount - 1 Step 1
                mInterfaces(loopindex) = mInterfaces(loopindex + 1)
            Next
            mInterfacesCount = mInterfacesCount - 1
            ReDim Preserve mInterfaces(mInterfacesCount)
        End If
    End Sub

    Public Function IsInterfaceInChannelGroup(ByVal pInterfaceNumber As Integer) As Boolean
        Dim Index As Integer
        For Index = 1 To mInterfacesCount Step 1
            If mInterfaces(Index) = pInterfaceNumber Then
                IsInterfaceInChannelGroup = True
                Exit For
            End If
        Next
    End Function

End Class
End Namespace
