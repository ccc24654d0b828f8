Namespace nsEngine
''' <summary>
''' This class represents a single IPv4 network mask. Each instance of this class is a host mask.
''' To represent a masked network use the class IPv4Subnet.
''' </summary>
<System.Runtime.InteropServices.ProgId("IPv4Mask_NET.IPv4Mask")> Public Class IPv4Mask
 Implements IComparable, ICloneable, IEquatable(Of IPv4Mask), IIPMask, IIPSubnetMask
#Region "Property declarations"

    'Number of bits on as prefix, the first convenient & natural means for our eventual clients...
    Private _MaskSlash As Integer

#End Region
#Region "Constructors"
    ''' <summary>
    ''' Initializes a new instance of the IPv4Mask class with
    ''' the specified prefix and using this uninteresting 
    ''' default.  Patterns for future development may not 
    ''' have just 32 bits, and you wouldn't want to duplicate
    ''' code, would you?
    ''' </summary>
    ''' <param name="pMaskSlash">The prefix to use for this netmask.</param>
    ''' <exception cref="ArgumentException">pMaskSlash is less than 0 or greater than 32.</exception>
    Public Sub New(ByVal pMaskSlash As Integer)
        ' Only prefixes 0 to 32 are stored. Error 5 surfaces in .NET as an ArgumentException,
        ' which matches the documented exception.
        If IsValidMask(pMaskSlash) Then
            _MaskSlash = pMaskSlash
        Else
            ' Prefix value invalid, so raise ComException.
            Err.Raise(5, "IPv4Mask::Initialize()", "Parameter pMaskSlash is not valid.")
        End If
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the IPv4Mask class with
    ''' a given string value.
    ''' </summary>
    ''' <param name="mask">The mask to use.</param>
    ''' <exception cref="ArgumentException">mask is not
    ''' a valid IPv4 mask.</exception>
    Public Sub New(ByVal mask As String)
        If IsValidMask(mask) Then
            ' This runs only after Is_Mask_Valid accepted the string, so Return_Subnet_Slash is
            ' never given a rejected mask.
            _MaskSlash = ip_routines.Return_Subnet_Slash(mask)
        Else
            Err.Raise(5, "IPv4Mask::Initialize()", "Parameter mask is not valid.")
        End If
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the IPv4Mask class with
    ''' a given decimal value.
    ''' </summary>
    ''' <param name="pDecimal">Mask as a decimal number.</param>
    Public Sub New(ByVal pDecimal As Double)
        Dim Index As Integer
        Dim Value As Double
        For Index = 31 To 0 Step -1
            Value = 2 ^ Index
            ' pDecimal is ByVal, so the caller's value is not changed by the subtraction.
            If pDecimal >= Value Then pDecimal -= Value Else Exit For
        Next Index
        ' Exit For leaves Index on the first zero bit, so 31 - 7 = 24. When all 32 bits are set
        ' the loop runs out with Index at -1, giving 32, and an input of 0 gives 0.
        _MaskSlash = 31 - Index
    End Sub

#End Region
#Region "Property definitions"

    ''' <summary>
    ''' Gets or sets the prefix length of the current instance.
    ''' </summary>
    ''' <value>Prefix length</value>
    Public ReadOnly Property Slash() As Integer Implements IIPSubnetMask.Slash
        Get
            Return _MaskSlash
        End Get
    End Property
#End Region
#Region "Methods"

    ''' <summary>
    ''' Determines whether a given prefix is a valid subnet mask.
    ''' </summary>
    ''' <param name="pMaskSlash">The prefix to check.</param>
    ''' <returns>True if pMaskSlash is a valid prefix
    ''' or False if pMaskSlash is not valid.</returns>
    Public Overloads Shared Function IsValidMask(ByVal pMaskSlash As Integer) As Boolean
        'This is simply to satisfy a MS recommendation.
        If (pMaskSlash < 0) Or (pMaskSlash > 32) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Determine whether a given mask is a valid subnet mask.
    ''' </summary>
    ''' <param name="mask">Mask to check.</param>
    ''' <returns>True if the mask is valid or False if otherwise.</returns>
    Public Overloads Shared Function IsValidMask(ByVal mask As String) As Boolean
        Try
            Return ip_routines.Is_Mask_Valid(mask)
        Catch
            'Is_Mask_Valid throws an error if the mask is invalid, so return False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the numerically equivalent value for the mask.
    ''' </summary>
    ''' <returns>
    ''' Returns the numerically equivalent value for the mask.
    ''' </returns>
    Public Function ToDecimal() As Double Implements IIPSubnetMask.ToDecimal, IIPMask.ToDecimal
        Dim Slash As Double = Me._MaskSlash
        Dim Octet1 As Double = 0
        Dim Octet2 As Double = 0
        Dim Octet3 As Double = 0
        Dim Octet4 As Double = 0
        ' Bit array
        Dim maskBitsDecimal(8) As Double
        maskBitsDecimal(0) = 0
        maskBitsDecimal(1) = 128
        maskBitsDecimal(2) = 192
        maskBitsDecimal(3) = 224
        maskBitsDecimal(4) = 240
        maskBitsDecimal(5) = 248
        maskBitsDecimal(6) = 252
        maskBitsDecimal(7) = 254
        maskBitsDecimal(8) = 255

        Octet1 = (Octet2 = Octet3 = Octet4 = 0)
        ' Octet1 takes the whole prefix when it is 8 or less. Each step below caps the current
        ' octet at 8 and carries the rest on to the next.
        Octet1 = Slash
        ' If value is more than 8 then the whole octet is all 255 and we decrement our Slash by 8
        ' which brings us to the next octet.
        If Slash > 8 Then
            Octet1 = 8
            Octet2 = Slash - 8
            Slash -= 8
        End If
        ' Repeat for octet 2.
        If Slash > 8 Then
            Octet2 = 8
            Octet3 = Slash - 8
            Slash -= 8
        End If
        ' And again for octet 3.
        If Slash > 8 Then
            Octet3 = 8
            Octet4 = Slash - 8
        End If
        ' The result can reach 4294967295, which is beyond Integer, hence Double.
        Return CDbl((16777216) * maskBitsDecimal(Octet1) + _
               (65536) * maskBitsDecimal(Octet2) + _
               (256) * maskBitsDecimal(Octet3) + _
               maskBitsDecimal(Octet4))
    End Function

    ''' <summary>
    ''' Compares the current instance of this class with another
    ''' of the same type and returns an integer that indicates whether
    ''' the current value is greater than, less than, or equal to
    ''' the other value.
    ''' </summary>
    ''' <param name="pObject">The mask to compare this instance to.</param>
    ''' <returns>
    ''' -1 if pObject is greater than the current instance.<br/>
    ''' 0 if pObject is equal to the current instance.<br/>
    ''' 1 if pObject is less than the current instance.
    ''' </returns>
    Public Overloads Function CompareTo(ByRef pObject As IPv4Mask) As Integer
        ' Ordering is by numeric value, so a longer prefix compares greater. A Nothing pObject
        ' raises NullReferenceException.
        If Me.ToDecimal() < pObject.ToDecimal() Then
            Return -1
        ElseIf Me.ToDecimal() > pObject.ToDecimal() Then
            Return 1
        End If
        Return 0
    End Function
    Private Overloads Function CompareTo1(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
        ' DirectCast raises InvalidCastException for anything that is not an IPv4Mask.
        Return Me.CompareTo(DirectCast(pObject, IPv4Mask))
    End Function
    Private Overloads Function CompareTo2(ByRef pRhs As IIPMask) As Integer Implements IIPMask.CompareTo
        Return Me.CompareTo(DirectCast(pRhs, IPv4Mask))
    End Function

    ''' <summary>
    ''' Returns a string representation of the current instance
    ''' of the IPv4Mask class.
    ''' </summary>
    ''' <returns>
    ''' Returns a string representation of the current instance
    ''' of the IPv4Mask class.
    ''' </returns>
    Public Function ToString_Renamed() As String Implements IIPSubnetMask.ToString_Renamed, IIPMask.ToString_Renamed
        ' Uses the same octet split as ToDecimal, read from a string table. For example, /26 gives
        ' 255.255.255.192.
        Dim Slash As Short = _MaskSlash
        Dim Octet1 As Short = -1
        Dim Octet2 As Short = 0
        Dim Octet3 As Short = 0
        Dim Octet4 As Short = 0
        Dim maskBits(8) As String
        maskBits(0) = "0"
        maskBits(1) = "128"
        maskBits(2) = "192"
        maskBits(3) = "224"
        maskBits(4) = "240"
        maskBits(5) = "248"
        maskBits(6) = "252"
        maskBits(7) = "254"
        maskBits(8) = "255"
        Octet1 = Slash
        If Slash > 8 Then
            Octet1 = 8
            Octet2 = Slash - 8
            Slash -= 8
        End If
        If Slash > 8 Then
            Octet2 = 8
            Octet3 = Slash - 8
            Slash -= 8
        End If
        If Slash > 8 Then
            Octet3 = 8
            Octet4 = Slash - 8
        End If
        Return maskBits(Octet1) & "." & maskBits(Octet2) & "." & maskBits(Octet3) & "." & maskBits(Octet4)
    End Function

    ''' <summary>
    ''' Returns the masked representation of a given address.
    ''' </summary>
    ''' <param name="pAddressToMask">
    ''' The address to perform a pattern mask against.
    ''' </param>
    ''' <returns>The masked address.</returns>
    Public Function GetMaskedAddress(ByRef pAddressToMask As IPv4Address) As IPv4Address
        ' The complexity of this algorithm makes it slower than simply comparing
        ' one string to another.
        Dim AdrDeci As Double = pAddressToMask.ToDecimal
        Dim MskDeci As Double = Me.ToDecimal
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
    Private Function GetMaskedAddress1(ByRef pAddressToMask As IIPAddress) As IIPAddress Implements IIPMask.GetMaskedAddress, IIPSubnetMask.GetMaskedAddress
        Return Me.GetMaskedAddress(DirectCast(pAddressToMask, IPv4Address))
    End Function

    Public Function Clone() As IPv4Mask
        ' The prefix is the only state, so a new mask built from it is a full copy.
        Return New IPv4Mask(_MaskSlash)
    End Function
    Private Function Clone1() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function

#Region "Supporting the IEquatable interface"
    Public Overloads Function Equals(ByVal other As IPv4Mask) As Boolean Implements IEquatable(Of IPv4Mask).Equals
        ' Masks are equal exactly when their prefixes are. A Nothing argument raises
        ' NullReferenceException.
        Return Me._MaskSlash.Equals(other._MaskSlash)
    End Function
    Public Overloads Overrides Function Equals(ByVal other As Object) As Boolean
        If other Is Nothing Then Return False
        Dim mask As IPv4Mask = TryCast(other, IPv4Mask)
        If (mask Is Nothing) Then Return False
        Return Me.Equals(mask)
    End Function
    Public Overrides Function GetHashCode() As Integer
        ' Hashed on the prefix alone, matching Equals.
        Return Me._MaskSlash.GetHashCode()
    End Function
#End Region

#End Region

End Class
End Namespace
