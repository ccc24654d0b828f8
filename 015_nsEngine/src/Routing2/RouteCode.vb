' Represents a route's origin as one private kind value, made only through the shared properties
' or FromText, and read back as its short text code through Label or ToString. Label and FromText
' use the same strings, so for each listed kind FromText(code.Label) gives back that kind:
' FromText("O E2") holds OspfExternal2, and its Label is "O E2". Text that matches no code maps to
' None, whose Label is the empty string, so unrecognised input and an unset value print the same.
' Because None is 0, a default-initialised RouteCode behaves the same as Unknown.
Namespace Routing2
    ''' <summary>
    ''' Discriminated union for representing Route States/Types
    ''' </summary>
    ''' <remarks></remarks>
    Friend Structure RouteCode

        ''' <summary>
        ''' The values only tell kinds apart within this structure; no member here sorts them or
        ''' does arithmetic on them, and 8 is not assigned to any kind.
        ''' </summary>
        Private Enum RouteCodeKind
            None = 0
            Connected = 1
            [Static] = 2
            Rip = 3
            Bgp = 4
            Eigrp = 5
            EigrpExternal = 6
            Ospf = 7
            OspfInterArea = 9
            OspfNssa1 = 10
            OspfNssa2 = 11
            OspfExternal1 = 12
            OspfExternal2 = 13
            IsIs = 14
            IsIsSummary = 15
            IsIsLevel1 = 16
            IsIsLevel2 = 17
            IsIsInterArea = 18
            Igrp = 19
        End Enum

        ''' <summary>
        ''' This is the only field, so two RouteCode values of the same kind are equal under the
        ''' structure's default Equals, even though each shared property builds a new value.
        ''' </summary>
        Private _code As RouteCodeKind

        ''' <summary>
        ''' Maps each kind to its short route code, and case is part of the result: IsIs gives
        ''' lowercase "i" while Igrp gives uppercase "I".
        ''' </summary>
        Public ReadOnly Property Label As String
            Get
                Select Case Me._code
                    Case RouteCodeKind.None
                        Return String.Empty
                    Case RouteCodeKind.Connected : Return "C"
                    Case RouteCodeKind.[Static] : Return "S"
                    Case RouteCodeKind.Rip : Return "R"
                    Case RouteCodeKind.Bgp : Return "B"
                    Case RouteCodeKind.Eigrp : Return "D"
                    Case RouteCodeKind.EigrpExternal : Return "D EX"
                    Case RouteCodeKind.Ospf : Return "O"
                    Case RouteCodeKind.OspfInterArea : Return "O IA"
                    Case RouteCodeKind.OspfNssa1 : Return "O N1"
                    Case RouteCodeKind.OspfNssa2 : Return "O N2"
                    Case RouteCodeKind.OspfExternal1 : Return "O E1"
                    Case RouteCodeKind.OspfExternal2 : Return "O E2"
                    Case RouteCodeKind.IsIs : Return "i"
                    Case RouteCodeKind.IsIsSummary : Return "i su"
                    Case RouteCodeKind.IsIsLevel1 : Return "i L1"
                    Case RouteCodeKind.IsIsLevel2 : Return "i L2"
                    Case RouteCodeKind.IsIsInterArea : Return "i ia"
                    Case RouteCodeKind.Igrp : Return "I"
                    ' Reached only by numbers that are not enum members, which this code never
                    ' passes to the private constructor; they print as empty text, as None does.
                    Case Else : Return String.Empty
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Holds None. Its Label is the empty string, which is also what FromText gives for
        ''' unrecognised text.
        ''' </summary>
        Public Shared ReadOnly Property Unknown As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.None)
            End Get
        End Property

        Public Shared ReadOnly Property Connected As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.Connected)
            End Get
        End Property

        Public Shared ReadOnly Property [Static] As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.[Static])
            End Get
        End Property

        Public Shared ReadOnly Property Bgp As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.Bgp)
            End Get
        End Property

        Public Shared ReadOnly Property Rip As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.Rip)
            End Get
        End Property

        Public Shared ReadOnly Property Eigrp As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.Eigrp)
            End Get
        End Property

        Public Shared ReadOnly Property EigrpExternal As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.EigrpExternal)
            End Get
        End Property

        Public Shared ReadOnly Property Ospf As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.Ospf)
            End Get
        End Property

        Public Shared ReadOnly Property OspfInterArea As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.OspfInterArea)
            End Get
        End Property

        Public Shared ReadOnly Property OspfExternal1 As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.OspfExternal1)
            End Get
        End Property

        Public Shared ReadOnly Property OspfExternal2 As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.OspfExternal2)
            End Get
        End Property

        Public Shared ReadOnly Property OspfNssa1 As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.OspfNssa1)
            End Get
        End Property

        Public Shared ReadOnly Property OspfNssa2 As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.OspfNssa2)
            End Get
        End Property

        Public Shared ReadOnly Property IsIs As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.IsIs)
            End Get
        End Property

        Public Shared ReadOnly Property IsIsSummary As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.IsIsSummary)
            End Get
        End Property

        Public Shared ReadOnly Property IsIsLevel1 As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.IsIsLevel1)
            End Get
        End Property

        Public Shared ReadOnly Property IsIsLevel2 As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.IsIsLevel2)
            End Get
        End Property

        ''' <summary>
        ''' Builds the same IsIsSummary kind as IsIsSummary, so its Label is "i su" and its value
        ''' equals that property's value.
        ''' </summary>
        Public Shared ReadOnly Property IsIsSummaryAlt As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.IsIsSummary)
            End Get
        End Property

        Public Shared ReadOnly Property Igrp As RouteCode
            Get
                Return New RouteCode(RouteCodeKind.Igrp)
            End Get
        End Property

        ''' <summary>
        ''' Private, so every value comes from a shared property, from FromText, or from the zero
        ''' default, which means None.
        ''' </summary>
        Private Sub New(ByVal code As RouteCodeKind)
            Me._code = code
        End Sub

        ''' <summary>
        ''' Compares the whole string with no trimming, and two-part codes such as "O IA" need
        ''' exactly one space; " O" or "O  IA" therefore map to None. IsIsInterArea ("i ia") is
        ''' produced only here, because no shared property returns it.
        ''' </summary>
        Public Shared Function FromText(ByVal shortForm As String) As RouteCode
            Select Case shortForm
                Case "B" : Return New RouteCode(RouteCodeKind.Bgp)
                Case "C" : Return New RouteCode(RouteCodeKind.Connected)
                Case "S" : Return New RouteCode(RouteCodeKind.[Static])
                Case "R" : Return New RouteCode(RouteCodeKind.Rip)
                Case "D" : Return New RouteCode(RouteCodeKind.Eigrp)
                Case "D EX" : Return New RouteCode(RouteCodeKind.EigrpExternal)
                Case "O" : Return New RouteCode(RouteCodeKind.Ospf)
                Case "O IA" : Return New RouteCode(RouteCodeKind.OspfInterArea)
                Case "O E1" : Return New RouteCode(RouteCodeKind.OspfExternal1)
                Case "O E2" : Return New RouteCode(RouteCodeKind.OspfExternal2)
                Case "O N1" : Return New RouteCode(RouteCodeKind.OspfNssa1)
                Case "O N2" : Return New RouteCode(RouteCodeKind.OspfNssa2)
                Case "i" : Return New RouteCode(RouteCodeKind.IsIs)
                Case "i ia" : Return New RouteCode(RouteCodeKind.IsIsInterArea)
                Case "i L1" : Return New RouteCode(RouteCodeKind.IsIsLevel1)
                Case "i L2" : Return New RouteCode(RouteCodeKind.IsIsLevel2)
                Case "i su" : Return New RouteCode(RouteCodeKind.IsIsSummary)
                Case "I" : Return New RouteCode(RouteCodeKind.Igrp)
                ' Any other text, including an empty string, gives None. Parsing never throws, but
                ' the unmatched input is not kept.
                Case Else : Return New RouteCode(RouteCodeKind.None)
            End Select

        End Function

        ''' <summary>
        ''' Returns the same text as Label, so string formatting of a RouteCode prints the short
        ''' code, or nothing for None.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Label
        End Function
    End Structure
End Namespace
