Namespace nsEngine

''' <summary>
''' Encapsulates memory and functionality for an IPv4 address.
''' </summary>
Public Class IPv4Address
    Implements IEquatable(Of IPv4Address)
    Implements IComparable
    Implements ICloneable
    Implements IIPAddress

    ''' <summary>
    ''' Used to store the value of the IPv4 address as a proper string.
    ''' </summary>
    Dim _Address As String

    ''' <summary>
    ''' The default constructor requires a string to be passed in.
    ''' </summary>
    Public Sub New(ByVal pAddress As String)
        ' Invalid text raises error 5, so no instance ever holds text that fails IsValidAddress.
        If IsValidAddress(pAddress) Then
            _Address = pAddress

        Else
            Err.Raise(5, "IPv4Address::Initialize()", "Given value was not a valid IPv4 address.")
        End If
    End Sub
    ''' <summary>
    ''' Filled on first use. IsMulticast recognises only these three addresses.
    ''' </summary>
    Shared multicastAddrs As List(Of String)
    Public Shared Function IsMulticast(address As IPv4Address) As Boolean
        If multicastAddrs Is Nothing Then
            multicastAddrs = New List(Of String)
            multicastAddrs.Add("224.0.0.1")
            multicastAddrs.Add("224.0.0.5")
            multicastAddrs.Add("224.0.0.10")
        End If

        Return multicastAddrs.Contains(address.ToString)
    End Function

    ''' <summary>
    ''' Indicates whether or not the given string conforms to our definition of an
    ''' IPv4 address.
    ''' </summary>
    ''' <param name="pAddress">The string to be tested.</param>
    ''' <returns>True if the given string is an IPv4 address, False otherwise.</returns>
    Public Shared Function IsValidAddress(ByVal pAddress As String) As Boolean
        Dim buff() As String
        Dim x, y As Integer
        Dim flag As Boolean = True

        'Separate the incoming string into octets
        buff = Split(pAddress, ".")

        'Do we have four octets?
        On Error Resume Next
        ' On Error Resume Next lets the checks continue past errors. Error 9 from UBound is
        ' treated as having no octets.
        y = UBound(buff)
        If Err.Number = 9 Then y = 0 : Err.Clear()
        If y <> 3 Then
            'This address can't possibly be correct
            flag = False
        Else
            'Otherwise, do they all test as being numeric?
            For x = 0 To 3
                If Not IsNumeric(buff(x)) Then
                    flag = False
                    Return flag
                End If

                'Are they all within the valid octet range?
                If buff(x) < 0 Or buff(x) > 255 Then
                    flag = False
                    Exit For
                End If
            Next
        End If

        Return flag
    End Function

    ''' <summary>
    ''' Indicates whether or not the given double can be converted into a valid IPv4 address.
    ''' </summary>
    ''' <param name="pDecimal">The double to be tested.</param>
    ''' <returns>True if conversion is possible, false otherwise.</returns>
    Public Shared Function IsValidDecimal(ByVal pDecimal As Double) As Boolean
        ' Accepts 0 through 4294967295 inclusive.
        If pDecimal < 0 Or pDecimal > 4294967295 Then ' 256 ^ 4 - 1
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns a string representing this particular address. Should correspond to the underlying
    ''' value of the protected _address member.
    ''' </summary>
    ''' <returns>A string representing this address.</returns>
    Public Function ToString_Renamed() As String Implements IIPAddress.ToString_Renamed
        ToString_Renamed = _Address
    End Function

    Public Overrides Function ToString() As String
        ToString = ToString_Renamed()
    End Function

    ''' <summary>
    ''' Represents the actual work that's carried out when calculating the decimal value
    ''' of an IP address using the address itself.
    ''' </summary>
    ''' <param name="pAddress">The IPv4 address to convert.</param>
    ''' <returns>The integer value of the address (as an address.</returns>
    Private Shared Function CalculateDecimal(ByVal pAddress As String) As Double
        Dim buff() As String
        Dim x As Double

        buff = Split(pAddress, ".")
        CalculateDecimal = 0
        x = 0
        Do While x <= 3
            CalculateDecimal += 256 ^ x * CInt(buff((3 - x)))
            x += 1
        Loop
    End Function

    ''' <summary>
    ''' Represents the actual work that's carried out when converting from a decimal address
    ''' back into its "real" dotted notation.
    ''' </summary>
    ''' <param name="pDecimal">The decimal value of the address.</param>
    ''' <returns>An IPv4 representation of the address.</returns>
    Private Shared Function CalculateString(ByVal pDecimal As Double) As IPv4Address
        ' This reverses CalculateDecimal: 167772161 splits into 10, 0, 0, 1.
        Dim buff(3) As Double
        Dim buff2 As String

        'Calculate each octet using a divisor of 256 in base 10
        buff(0) = Int(pDecimal / 16777216) : pDecimal = pDecimal - (16777216 * buff(0))
        buff(1) = Int(pDecimal / 65536) : pDecimal = pDecimal - (65536 * buff(1))
        buff(2) = Int(pDecimal / 256) : pDecimal = pDecimal - (256 * buff(2))
        buff(3) = pDecimal

        'Put together the final string
        buff2 = buff(0) & "." & buff(1) & "." & buff(2) & "." & buff(3)

        Return New IPv4Address(buff2)

    End Function

    ''' <summary>
    ''' Returns the decimal value of a given IPv4 address.
    ''' </summary>
    ''' <param name="pAddress">The address to convert to decimal.</param>
    ''' <returns>The decimal representation of this address.</returns>

    Public Shared Function AddressToDecimal(ByVal pAddress As String) As Double
        ' Invalid text raises error 5; DecimalToAddress throws ArgumentException instead.
        If IsValidAddress(pAddress) Then
            AddressToDecimal = CalculateDecimal(pAddress)
        Else
            Err.Raise(5, "IPv4Address::AddressToDecimal()", "Given value was not a valid IPv4 address.")
        End If
    End Function

    ''' <summary>
    ''' Returns the IPv4 representation of a given decimal address.
    ''' </summary>
    ''' <param name="pDecimal">The decimal to be converted into a proper IPv4 address.</param>
    ''' <returns>An IPv4 representation of the given address.</returns>
    Public Shared Function DecimalToAddress(ByVal pDecimal As Double) As IPv4Address
        If Not IsValidDecimal(pDecimal) Then
            Throw New ArgumentException("Given argument 'pDecimal' was not a valid IPv4 decimal.")
        Else
            DecimalToAddress = CalculateString(pDecimal)
        End If
    End Function

    ''' <summary>
    '''  This function will return the decimal representation of this Address object.
    '''</summary>
    ''' <returns>The decimal version of this address.</returns>
    Public Function ToDecimal() As Double Implements IIPAddress.ToDecimal
        ' Relies on the constructor having validated _Address.
        ToDecimal = IPv4Address.CalculateDecimal(Me._Address)
    End Function

    ''' <summary>
    ''' Implementation of IComparable, taking another address and comparing it to itself.
    ''' Calculations are carried out using the decimal form of the address.
    ''' </summary>
    ''' <param name="pObject">The IPv4 address to be compared with this one.</param>
    ''' <returns>-1 if this address is "less than" the given address, 0 if the two are equal, or 1 if this address is greater than the given address.</returns>
    Public Function CompareTo(ByRef pObject As IPv4Address) As Integer
        If Me.ToDecimal < pObject.ToDecimal Then
            Return -1
        ElseIf Me.ToDecimal > pObject.ToDecimal Then
            Return +1
        Else
            Return 0
        End If
    End Function
    Private Function CompareToObject(ByVal pObject As Object) As Integer Implements IComparable.CompareTo
        Return CompareTo(pObject)
    End Function
    Private Function CompareToIIPAddress(ByRef pRhs As IIPAddress) As Integer Implements IIPAddress.CompareTo
        Return CompareTo(pRhs)
    End Function

    Public Function Clone() As IPv4Address
        Return New IPv4Address(Me._Address)
    End Function
    Private Function CloneObject() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Public Overloads Function Equals(ByVal other As IPv4Address) As Boolean Implements IEquatable(Of IPv4Address).Equals
        Return _Address.Equals(other._Address)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim rhs As IPv4Address = TryCast(obj, IPv4Address)
        If rhs Is Nothing Then
            Return False
        End If

        Return Equals(rhs)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return _Address.GetHashCode()
    End Function

End Class

End Namespace
