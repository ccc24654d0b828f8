' Holds traffic-generator configuration: a generator owns an ordered list of traffic policies,
' each policy owns an ordered list of traffic classes, and both levels start shut down. IsTraffic
' cascades from generator to policy to class, so traffic exists only when the generator and some
' enabled policy with a class whose traffic is set all line up. Show and ShowRun build display and
' running-config text by appending each child's own output in list order. Current-index properties
' point at one policy or class and ignore out-of-range values.
Option Strict On
Option Explicit On

Namespace nsEngine
Friend Class TrafficGenerator
    ''' <summary>
    ''' Starts True, so a new generator produces no traffic until it is explicitly enabled.
    ''' </summary>
    Private m_Shutdown As Boolean
    Private m_TrafficPolicies As Generic.List(Of TrafficPolicy)
    Private m_CurrentIndex As Integer

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Sets up the empty list and shut-down default that every other member relies on.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        m_TrafficPolicies = New Generic.List(Of TrafficPolicy)
        m_Shutdown = True
    End Sub

    Public Property Shutdown() As Boolean
        Get
            Shutdown = m_Shutdown
        End Get
        Set(ByVal Value As Boolean)
            m_Shutdown = Value
        End Set
    End Property
    Public ReadOnly Property TrafficPolicies() As Generic.List(Of TrafficPolicy)
        Get
            TrafficPolicies = m_TrafficPolicies
        End Get
    End Property
    Public Property CurrentTrafficPolicyIndex() As Integer
        Get
            CurrentTrafficPolicyIndex = m_CurrentIndex
        End Get
        Set(ByVal Value As Integer)
            ' With 3 policies, setting 5 or -1 keeps the old index; on an empty list no value is
            ' accepted and the index stays 0.
            If Value >= 0 And Value < TrafficPolicies.Count Then
                m_CurrentIndex = Value
            End If
        End Set
    End Property
    Public Function IsTraffic() As Boolean
        Dim i As Integer

        IsTraffic = False

        ' A shut-down generator reports no traffic without asking any policy; otherwise the first
        ' policy with traffic ends the scan.
        If Not Shutdown Then
            For i = 0 To TrafficPolicies.Count - 1
                If TrafficPolicies(i).IsTraffic() = True Then
                    IsTraffic = True
                    Exit For
                End If
            Next
        End If
    End Function
    Public Function TrafficPolicyExists(ByVal PolicyName As String) As Boolean
        If TrafficPolicySearch(PolicyName) >= 0 Then
            TrafficPolicyExists = True
        Else
            TrafficPolicyExists = False
        End If
    End Function
    ''' <summary>
    ''' Linear scan returning the first matching position, so with duplicate names later policies
    ''' are never found; -1 means no match.
    ''' </summary>
    Public Function TrafficPolicySearch(ByVal PolicyName As String) As Integer
        Dim i As Integer

        For i = 0 To TrafficPolicies.Count - 1
            If PolicyName = TrafficPolicies(i).PolicyName Then
                TrafficPolicySearch = i
                Exit Function
            End If
        Next
        TrafficPolicySearch = -1
    End Function
    Public Function ShowTrafficPolicy(Optional ByVal trafficPolicyName As String = "") As String
        Dim i As Integer
        Dim routerOutput As String
        Dim policyindex As Integer

        ' The text is built from temp_router.TrafficGenerator rather than from Me, so it reflects
        ' that instance's shutdown state and policies.
        If temp_router.TrafficGenerator.Shutdown = True Then
            routerOutput = "Traffic Generator is Disabled." & vbNewLine
        Else
            routerOutput = "Traffic Generator is Enabled." & vbNewLine
        End If

        If trafficPolicyName = "" Then
            For i = 0 To temp_router.TrafficGenerator.TrafficPolicies.Count - 1
                routerOutput &= temp_router.TrafficGenerator.TrafficPolicies(i).Show() & vbNewLine
            Next i
        Else
            ' Exists and Search each scan the list, so a named lookup walks it twice.
            If temp_router.TrafficGenerator.TrafficPolicyExists(trafficPolicyName) = True Then
                policyindex = temp_router.TrafficGenerator.TrafficPolicySearch(trafficPolicyName)
                routerOutput &= temp_router.TrafficGenerator.TrafficPolicies(policyindex).Show() & vbNewLine
            Else
                ' Assignment, not append: the missing-policy error replaces the enabled/disabled
                ' header.
                routerOutput = "%Error: Traffic Policy " & trafficPolicyName & " does not exist."
            End If
        End If

        ShowTrafficPolicy = routerOutput
    End Function
    Public Function ShowRun() As String
        Dim i As Integer

        ' A block is emitted if the generator is enabled or has any policy; a shut generator with
        ' no policies returns Nothing, since ShowRun is never assigned.
        If Shutdown = False Or Not (TrafficPolicies.Count = 0) Then
            ShowRun = "traffic-generator" & vbNewLine
            If Shutdown = False Then
                ' Only the enabled state is written; shut down is the default and is left
                ' implicit.
                ShowRun &= " no shut" & vbNewLine
            End If

            For i = 0 To TrafficPolicies.Count - 1
                ShowRun &= TrafficPolicies(i).ShowRun()
            Next
        End If
    End Function

End Class

''' <summary>
''' Equality is structural, so two separately built policies with the same settings compare equal.
''' </summary>
Friend Class TrafficPolicy
    Implements IEquatable(Of TrafficPolicy)

    Private m_Name As String
    Private m_Destination As String
    Private m_TrafficClasses As Generic.List(Of TrafficClass)
    Private m_CurrentIndex As Integer
    Private m_Shutdown As Boolean

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Initialize_Renamed()
        m_TrafficClasses = New Generic.List(Of TrafficClass)
        m_Shutdown = True
    End Sub

    Public Property PolicyName() As String
        Get
            PolicyName = m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property
    Public Property Destination() As String
        Get
            Destination = m_Destination
        End Get
        Set(ByVal Value As String)
            ' Invalid addresses are stored as an empty string, which Show reports as NO
            ' DESTINATION SET and ShowRun omits.
            If ip_routines.Is_Ip_Valid(Value) Then
                m_Destination = Value
            Else
                m_Destination = ""
            End If
        End Set
    End Property
    Public ReadOnly Property TrafficClasses() As Generic.List(Of TrafficClass)
        Get
            TrafficClasses = m_TrafficClasses
        End Get
    End Property
    Public Property CurrentTrafficClassIndex() As Integer
        Get
            CurrentTrafficClassIndex = m_CurrentIndex
        End Get
        Set(ByVal Value As Integer)
            ' Same guard as the generator's index: out-of-range values, including any value on an
            ' empty list, leave the index unchanged.
            If Value >= 0 And Value < TrafficClasses.Count Then
                m_CurrentIndex = Value
            End If
        End Set
    End Property
    Public Property Shutdown() As Boolean
        Get
            Shutdown = m_Shutdown
        End Get
        Set(ByVal Value As Boolean)
            m_Shutdown = Value
        End Set
    End Property
    Public Function IsTraffic() As Boolean
        Dim i As Integer

        IsTraffic = False

        ' Mirrors the generator's check one level down: a shut policy reports no traffic even if
        ' its classes are set.
        If Not Shutdown Then
            For i = 0 To TrafficClasses.Count - 1
                If TrafficClasses(i).IsTrafficClassSet Then
                    IsTraffic = True
                    Exit For
                End If
            Next
        End If
    End Function
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Equals = False
        Else
            Dim other As TrafficPolicy = TryCast(obj, TrafficPolicy)
            If other Is Nothing Then
                Equals = False
            Else
                Equals = Me.Equals(other)
            End If
        End If
    End Function
    ''' <summary>
    ''' Classes are compared position by position, so the same classes in another order make
    ''' policies unequal; the current index is not compared.
    ''' </summary>
    Public Overloads Function Equals(ByVal rhs As TrafficPolicy) As Boolean Implements IEquatable(Of TrafficPolicy).Equals
        Dim i As Integer

        If PolicyName <> rhs.PolicyName Then
            Equals = False
        ElseIf Destination <> rhs.Destination Then
            Equals = False
        ElseIf Shutdown <> rhs.Shutdown Then
            Equals = False
        ElseIf TrafficClasses.Count <> rhs.TrafficClasses.Count Then
            Equals = False
        Else
            For i = 0 To TrafficClasses.Count - 1
                If Not TrafficClasses(i).Equals(rhs.TrafficClasses(i)) Then
                    Equals = False
                    Exit Function
                End If
            Next
            Equals = True
        End If
    End Function
    Public Function Show(Optional ByVal indention As String = "") As String
        ' Any non-space character discards the indent: "    " is kept, "  >" becomes "".
        If Replace(indention, " ", "") <> "" Then
            indention = ""
        End If

        Dim i As Integer
        Dim policyOutput As String

        If PolicyName = "" Then
            policyOutput = vbNewLine & indention & "Traffic-Policy: NO NAME SET" & vbNewLine
        Else
            policyOutput = vbNewLine & indention & "Traffic-Policy: " & PolicyName & vbNewLine
        End If

        If Shutdown Then
            policyOutput &= indention & "  Current State: Policy is Disabled." & vbNewLine
        Else
            policyOutput &= indention & "  Current State: Policy is Enabled." & vbNewLine
        End If

        If Destination = "" Then
            policyOutput &= indention & "  Destination: NO DESTINATION SET" & vbNewLine
        Else
            policyOutput &= indention & "  Destination: " & Destination & vbNewLine
        End If

        For i = 0 To TrafficClasses.Count - 1
            ' Each class gets its own two-space indent on top of the policy's, nesting it under
            ' the policy heading.
            policyOutput &= indention & TrafficClasses(i).Show("  ") & vbNewLine
        Next

        Show = policyOutput
    End Function
    Public Function ShowRun() As String
        Dim i As Integer

        ' An unnamed policy writes nothing and returns Nothing, so it disappears from
        ' running-config even if it has a destination or classes.
        If PolicyName <> "" Then
            ShowRun = " traffic-policy " & PolicyName & vbNewLine
            If Destination <> "" Then
                ShowRun &= " destination " & Destination & vbNewLine
            End If
            If Not Shutdown Then
                ShowRun &= " no shutdown" & vbNewLine
            End If

            For i = 0 To TrafficClasses.Count - 1
                ShowRun &= TrafficClasses(i).ShowRun()
            Next
        End If
    End Function

End Class
End Namespace
