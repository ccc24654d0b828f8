' Describes one interface's OSPF area assignment, identified by a process number, an area number
' and an interface name. It serves as a public value object and also through the IInterfaceMask
' members. Covers matches an interface by its name alone, IsProcessConfig reports that the mask is
' not a process-level entry, and ShowRunningConfig renders the matching interface command.
' Instances sort by process, then area, then name.
Namespace nsEngine

<System.Runtime.InteropServices.ProgId("OspfAreaMask_NET.OspfAreaMask")> Public Class OspfAreaMask
    Implements IComparable, IInterfaceMask

    Private mAreaID As Double
    Private mProcessID As Double
    Private mInterfaceName As String

    Public Sub New(ByVal pProcessID As Double, ByVal pAreaID As Double, ByVal pInterfaceName As String)

        mAreaID = pAreaID
        mProcessID = pProcessID
        mInterfaceName = pInterfaceName

    End Sub

    Public ReadOnly Property AreaID() As Double
        Get
            Return mAreaID
        End Get
    End Property

    Public ReadOnly Property ProcessID() As Double
        Get
            Return mProcessID
        End Get
    End Property

    Public ReadOnly Property InterfaceName() As String
        Get
            Return mInterfaceName
        End Get
    End Property

    ''' <summary>
    ''' CInt rounds the Double to the nearest integer with ties to even, so an area of 2.5 is
    ''' reported as 2; values outside Integer range throw OverflowException.
    ''' </summary>
    Private ReadOnly Property AreaID1() As Integer Implements IInterfaceMask.AreaID
        Get
            Return CInt(mAreaID)
        End Get
    End Property

    Public Function CompareTo(ByVal pObject As OspfAreaMask) As Integer

        If mProcessID < pObject.ProcessID Then
            CompareTo = -1
        ElseIf mProcessID > pObject.ProcessID Then
            CompareTo = 1
        ElseIf mAreaID < pObject.AreaID Then
            CompareTo = -1
        ElseIf mAreaID > pObject.AreaID Then
            CompareTo = 1
        Else
            ' When process and area are equal, the names are compared without regard to case, so
            ' "Eth0" and "eth0" compare as 0.
            CompareTo = StrComp(mInterfaceName, pObject.InterfaceName, CompareMethod.Text)
        End If

    End Function

    Private Function CompareTo1(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        ' Nothing and objects of any other type sort before this mask.
        If Not TypeOf obj Is OspfAreaMask Then
            CompareTo1 = -1
        Else
            CompareTo1 = CompareTo(CType(obj, OspfAreaMask))
        End If

    End Function

    Private Function Covers(ByVal pInterface As IOspfInterface) As Boolean Implements IInterfaceMask.Covers

        Covers = (pInterface.Name = mInterfaceName)

    End Function

    Private Function IsProcessConfig() As Boolean Implements IInterfaceMask.IsProcessConfig

        Return False

    End Function

    Private Function Show(Optional ByVal pIndention As String = "") As String Implements IInterfaceMask.Show

        Show = pIndention & mInterfaceName

    End Function

    Private Function ShowRunningConfig(Optional ByVal pIndention As String = "") As String Implements IInterfaceMask.ShowRunningConfig

        ' With process 1 and area 0 this yields "ip ospf 1 area 0" followed by CRLF, unlike Show,
        ' which adds no line break.
        Return pIndention & "ip ospf " & mProcessID & " area " & mAreaID & vbCrLf

    End Function

End Class
End Namespace
