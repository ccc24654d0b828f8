' Holds LSAs briefly before releasing them in batches: PaceLsa banks each LSA in a slot or
' replaces a banked copy with a newer one. A one-second timer ages the slots and raises
' LsasReleased with those that have waited long enough. Both paths run under one lock shared by
' all pacers, and the timer switches itself off once the bank empties.
Option Strict Off
Option Explicit On

Imports log4net
Namespace nsEngine
<System.Runtime.InteropServices.ProgIdAttribute("OspfLsaPacer_NET.OspfLsaPacer")> Friend Class OspfLsaPacer
    Private WithEvents m1sTimer As System.Timers.Timer
    Private mLsaBank As Collection
    Event LsasReleased(ByVal pLsaList As Collection)
    Shared mLockObject As Object

    Private Function IndexOf(ByVal pLsa As IOspfLsa) As Integer
        'Same LSA, without regard to sequence number
        Dim lCounter As Integer
        Dim lSlot As OspfLsaSlot

        IndexOf = -1
        For lCounter = 1 To mLsaBank.Count()
            lSlot = mLsaBank(lCounter)
            If lSlot.Lsa.OspfLsaHeader.LSType = pLsa.OspfLsaHeader.LSType Then
                If CType(lSlot.Lsa, IComparable).CompareTo(pLsa) = 0 Then
                    IndexOf = lCounter
                    Exit For
                End If
            End If
        Next

    End Function
    Private Function IsNewer(ByVal pLeftLsa As IOspfLsa, ByVal pRightLsa As IOspfLsa) As Boolean
        IsNewer = pLeftLsa.OspfLsaHeader.LSSequenceNumber > pRightLsa.OspfLsaHeader.LSSequenceNumber
    End Function
    Private Sub Class_Initialize_Renamed()
        If mLockObject Is Nothing Then
            mLockObject = New Object
        End If

        mLsaBank = New Collection
        m1sTimer = New System.Timers.Timer
        m1sTimer.Interval = 1000
        m1sTimer.SynchronizingObject = GlobalSynchronizingObject
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mLsaBank = Nothing
        m1sTimer.Enabled = False
        m1sTimer = Nothing
    End Sub
    Private Sub m1sTimer_Tick() Handles m1sTimer.Elapsed
        Dim lCounter As Integer
        Dim lLsa As Collection
        Dim lSlot As OspfLsaSlot

        SyncLock mLockObject
            lLsa = New Collection

            ' Walking backwards keeps the indices of unvisited slots valid as released ones are
            ' removed. A slot entered at age 1 is aged to 5 over four ticks and released on the
            ' fifth, so an LSA waits four to five seconds depending on when in the timer cycle it
            ' arrived.
            For lCounter = mLsaBank.Count() To 1 Step -1
                lSlot = mLsaBank(lCounter)
                If lSlot.Age >= 5 Then
                    lLsa.Add(lSlot.Lsa)
                    mLsaBank.Remove(lCounter)
                Else
                    lSlot.Age = lSlot.Age + 1
                End If
            Next

            If lLsa.Count > 0 Then
                RaiseEvent LsasReleased(lLsa)
            End If

            If mLsaBank.Count = 0 Then
                m1sTimer.Enabled = False
            End If


        End SyncLock

    End Sub
    Public Sub PaceLsa(ByVal pLsa As IOspfLsa)
        Dim lIndex As Integer
        Dim lSlot As OspfLsaSlot

        SyncLock mLockObject
            lIndex = IndexOf(pLsa)
            If lIndex = -1 Then
                lSlot = New OspfLsaSlot
                lSlot.Age = 1
                lSlot.Lsa = pLsa
                mLsaBank.Add(lSlot)
            Else
                ' An equal or older sequence leaves the banked LSA in place; a replacement keeps
                ' the slot's age, so updating does not delay the release.
                If IsNewer(pLsa, mLsaBank(lIndex).Lsa) Then
                    mLsaBank.Item(lIndex).Lsa = pLsa
                End If

            End If

            If m1sTimer.Enabled = False Then
                m1sTimer.Enabled = True
            End If
        End SyncLock

    End Sub

End Class
End Namespace
