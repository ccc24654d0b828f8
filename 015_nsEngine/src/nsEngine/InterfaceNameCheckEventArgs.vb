' Carries an interface name to event handlers and lets them mark it valid by setting Validated.
' Validated starts False, so a check that no handler answers counts as a rejection. ExtendedPing
' raises it while parsing its source prompt.
Namespace nsEngine
    Public Class InterfaceNameCheckEventArgs
        Inherits System.EventArgs

#Region "Fields"
        Private _Name As String
        Private _Validated As Boolean
#End Region

#Region "Properties"
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property
        Public Property Validated() As Boolean
            Get
                Return _Validated
            End Get
            Set(ByVal Value As Boolean)
                _Validated = Value
            End Set
        End Property
#End Region

#Region "ctor"
        Public Sub New(ByVal interfaceName As String)
            MyBase.New()
            Name = interfaceName
            Validated = False
        End Sub
#End Region

    End Class
End Namespace
