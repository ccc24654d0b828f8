' Picks the address with the largest numeric value, keeping the first of equal maxima, and returns
' Nothing when the sequence is empty or no address exceeds zero.
#Region "Declarations"

Option Strict On
Namespace Forwarding
Public Module AddressHelper

    Public Function MaxAddress(addrs As IEnumerable(Of nsEngine.IPv4Address)) As nsEngine.IPv4Address
        Dim max As New nsEngine.IPv4Address("0.0.0.0")
        For Each addr In addrs
            If addr.ToDecimal > max.ToDecimal Then
                max = addr
            End If
        Next
        If max.ToString_Renamed() = "0.0.0.0" Then
            Return Nothing
        Else
            Return max
        End If
    End Function


End Module
End Namespace

#End Region
