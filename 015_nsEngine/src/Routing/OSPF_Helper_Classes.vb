' Stores OSPF administrative distances for intra-area, inter-area and external routes, plus two
' default-originate flags. OspfDistance starts every distance at 110, and ToString renders only
' the distances changed from that default, so it returns an empty string whenever IsDefault is
' true.
Namespace Routing
Public Class OspfDistance

    ' Properties

    Public Property IntraAreaDistance() As Integer
    Public Property InterAreaDistance() As Integer
    Public Property ExternalDistance() As Integer
    Public ReadOnly Property DefaultIntraAreaDistance() As Integer
        Get
            Return 110
        End Get
    End Property
    Public ReadOnly Property DefaultInterAreaDistance() As Integer
        Get
            Return 110
        End Get
    End Property
    Public ReadOnly Property DefaultExternalDistance() As Integer
        Get
            Return 110
        End Get
    End Property
    Public ReadOnly Property IsDefault() As Boolean
        Get
            Return ((Me.IntraAreaDistance = Me.DefaultIntraAreaDistance) AndAlso ((Me.InterAreaDistance = Me.DefaultInterAreaDistance) AndAlso (Me.ExternalDistance = Me.DefaultExternalDistance)))
        End Get
    End Property

    ' Methods

    Public Function IsSameAs(ByVal other As OspfDistance) As Boolean
        ' Compares the three distances field by field; a Nothing argument raises a
        ' NullReferenceException.
        Return ((Me.IntraAreaDistance = other.IntraAreaDistance) AndAlso ((Me.InterAreaDistance = other.InterAreaDistance) AndAlso (Me.ExternalDistance = other.ExternalDistance)))
    End Function

    Public Sub New()
        MyBase.New()
        ' Defaults are read through the Default properties, so the value 110 is defined in one
        ' place for construction, IsDefault and ToString.
        Me.IntraAreaDistance = Me.DefaultIntraAreaDistance
        Me.InterAreaDistance = Me.DefaultInterAreaDistance
        Me.ExternalDistance = Me.DefaultExternalDistance
    End Sub

    Public Overrides Function ToString() As String
        Dim s As New List(Of String)
        ' Keywords always come in intra, inter, external order, for example intra 90 and external
        ' 150 give "intra-area 90 external 150".
        If (Me.IntraAreaDistance <> Me.DefaultIntraAreaDistance) Then
            s.Add("intra-area")
            s.Add(CStr(Me.IntraAreaDistance))
        End If
        If (Me.InterAreaDistance <> Me.DefaultInterAreaDistance) Then
            s.Add("inter-area")
            s.Add(CStr(Me.InterAreaDistance))
        End If
        If (Me.ExternalDistance <> Me.DefaultExternalDistance) Then
            s.Add("external")
            s.Add(CStr(Me.ExternalDistance))
        End If
        Return String.Join(" ", s)
    End Function

End Class
Partial Public Class DefaultOriginate

    ' Properties

    Public Property IsEnabled() As Boolean
    Public Property AlwaysAdvertise() As Boolean


    ' Methods

    Public Sub New()
        MyBase.New()

    End Sub

End Class

End Namespace
