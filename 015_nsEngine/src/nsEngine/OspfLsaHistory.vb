' Keeps one shared record of the last sequence number seen for each LSA, identified by type, link
' state ID and advertising router. GetLastLsaSequence registers an unknown LSA and returns 0, and
' UpdateLsaSequence only changes records that already exist. A sequence can therefore be saved
' only after GetLastLsaSequence has been called for that LSA.
Option Strict Off
Option Explicit On

Imports log4net
Namespace nsEngine
<System.Runtime.InteropServices.ProgIdAttribute("OspfLsaHistory_NET.OspfLsaHistory")> Friend Class OspfLsaHistory
    Private mLsaList As New Collection

    ' Instance of an OspfLsaHistory Object.
    Private Shared mInstance As OspfLsaHistory
    Private Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Creates the single instance on first use; the private constructor keeps other code from
    ''' making more.
    ''' </summary>
    Public Shared Function GetInstance() As OspfLsaHistory
        If mInstance Is Nothing Then
            mInstance = New OspfLsaHistory
        End If

        GetInstance = mInstance
    End Function

    Public Sub UpdateLsaSequence(ByVal pLsa As IOspfLsa, ByVal pSequence As Integer)
        Dim lIndex As Integer
        Dim lLsa As IOspfLsa

        lIndex = IndexOf(pLsa)
        If lIndex <> -1 Then
            lLsa = mLsaList.Item(lIndex)
            lLsa.OspfLsaHeader.LSSequenceNumber = pSequence
        End If

    End Sub
    Public Function GetLastLsaSequence(ByVal pLsa As IOspfLsa) As Integer
        Dim lIndex As Integer

        lIndex = IndexOf(pLsa)
        If lIndex = -1 Then
            GetLastLsaSequence = 0
            ' The stored entry is the LSA's Clone result, and that entry's sequence, not 0, is
            ' what later calls return.
            mLsaList.Add(pLsa.Clone)
        Else
            Dim lLsa As IOspfLsa

            lLsa = mLsaList.Item(lIndex)
            GetLastLsaSequence = lLsa.OspfLsaHeader.LSSequenceNumber
        End If

    End Function
    Private Function IndexOf(ByVal pLsa As IOspfLsa) As Integer
        Dim lCounter As Integer
        Dim lLsa As IOspfLsa

        IndexOf = -1
        For lCounter = 1 To mLsaList.Count()
            lLsa = mLsaList(lCounter)
            If lLsa.OspfLsaHeader.LSType = pLsa.OspfLsaHeader.LSType Then
                If lLsa.OspfLsaHeader.LSID.CompareTo(pLsa.OspfLsaHeader.LSID) = 0 Then
                    If lLsa.OspfLsaHeader.AdvertisingRouter.CompareTo(pLsa.OspfLsaHeader.AdvertisingRouter) = 0 Then
                        IndexOf = lCounter

                        Exit For
                    End If
                End If
            End If
        Next
    End Function
End Class
End Namespace
