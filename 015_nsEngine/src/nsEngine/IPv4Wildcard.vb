' Holds an IPv4 wildcard (inverse mask) as its dotted string, checked on construction, and
' converts it to a number on demand. Masking inverts that number to get an ordinary mask, then
' keeps only the address bits where that mask is set. Ordering compares the numeric values.
Namespace nsEngine
''' <summary>
''' This class represents a single IPv4 wildcard (inverse) mask.
''' </summary>
<System.Runtime.InteropServices.ProgId("IPv4Wildcard_NET.IPv4Wildcard")> Public Class IPv4Wildcard
 Implements IComparable, IIPMask

    ''' <summary>
    ''' Stored exactly as given, so ToDecimal parses it again on every call.
    ''' </summary>
    Private mWildcard As String

    Public Sub New(ByVal pWildcard As String)
        If IsValidWildcard(pWildcard) Then
            mWildcard = pWildcard
        Else
            Err.Raise(5, "IPv4Wildcard::Initialize()", "Given value was not a valid IPv4 wildcard.")
        End If
    End Sub

    ''' <summary>
    ''' Determines whether a given string is a valid wildcard.
    ''' </summary>
    Public Shared Function IsValidWildcard(ByVal pWildcard As String) As Boolean
        Dim Index As Integer
        Dim Octets() As String
        Dim UpperBound As Integer
        IsValidWildcard = True
        Octets = Split(pWildcard, ".")
        ' Error 9 (subscript out of range) from UBound is treated as an empty split, which then
        ' fails the four-part check.
        On Error Resume Next
        UpperBound = UBound(Octets, 1)
        If Err.Number = 9 Then
            UpperBound = 0
            Err.Clear()
        End If
        If UpperBound <> 3 Then
            IsValidWildcard = False
        Else
            For Index = 0 To 3
                If Not IsNumeric(Octets(Index)) Then
                    IsValidWildcard = False
                    Exit Function
                End If
                If CDbl(Octets(Index)) < 0 Or CDbl(Octets(Index)) > 255 Then
                    IsValidWildcard = False
                    Exit Function
                End If
            Next
        End If
    End Function

    Public Function ToString_Renamed() As String Implements IIPMask.ToString_Renamed
        Return mWildcard
    End Function

    ''' <summary>
    ''' Returns the address masked with the inverse of this wildcard.
    ''' </summary>
    Public Function GetMaskedAddress(ByRef pAddressToMask As IPv4Address) As IPv4Address
        Dim AdrDeci As Double = pAddressToMask.ToDecimal
        Dim MskDeci As Double = 4294967295.0 - Me.ToDecimal
        Dim MaskedAddress As Double = 0
        Dim x As Double
        Dim y As Double

        For i As Integer = 32 To 0 Step -1
            x = Int(AdrDeci / (2 ^ i))
            AdrDeci -= (x * (2 ^ i))
            y = Int(MskDeci / (2 ^ i))
            MskDeci -= (y * (2 ^ i))
            If x = 1 And y = 1 Then
                MaskedAddress += (2 ^ i)
            End If
        Next
        Return IPv4Address.DecimalToAddress(MaskedAddress)
    End Function
    Private Function GetMaskedAddress1(ByRef pAddressToMask As IIPAddress) As IIPAddress Implements IIPMask.GetMaskedAddress
        Return Me.GetMaskedAddress(DirectCast(pAddressToMask, IPv4Address))
    End Function

    Public Function ToDecimal() As Double Implements IIPMask.ToDecimal
        Dim Octets() As String = Split(mWildcard, ".")
        Return 16777216 * CDbl(Octets(0)) + 65536 * CDbl(Octets(1)) + 256 * CDbl(Octets(2)) + CDbl(Octets(3))
    End Function

    Public Function CompareTo(ByRef pObject As IPv4Wildcard) As Integer
        If Me.ToDecimal() < pObject.ToDecimal() Then
            Return -1
        ElseIf Me.ToDecimal() > pObject.ToDecimal() Then
            Return 1
        End If
        Return 0
    End Function
    Private Function CompareTo1(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
        ' DirectCast throws InvalidCastException if the other object is not an IPv4Wildcard.
        Return Me.CompareTo(DirectCast(pObject, IPv4Wildcard))
    End Function
    Private Function CompareTo2(ByRef pRhs As IIPMask) As Integer Implements IIPMask.CompareTo
        Return Me.CompareTo(DirectCast(pRhs, IPv4Wildcard))
    End Function

End Class
End Namespace
