''' <summary>
''' The person using NetSim: the account credentials the usage statements are uploaded with, and the
''' product version the licence check left. A user built with no arguments (licence-server mode)
''' has no account and the demo version.
''' </summary>
Public Class User

    Public Property Email As String = ""
    Public Property Password As String = ""
    Public Property Version As nsEngine.Activation.ProductVersionType = nsEngine.Activation.ProductVersionType.DEMO

    Public Sub New()
    End Sub

    Public Sub New(ByVal pEmail As String, ByVal pPassword As String, ByVal pVersion As nsEngine.Activation.ProductVersionType)
        Email = If(pEmail, "")
        Password = If(pPassword, "")
        Version = pVersion
    End Sub

    ''' <summary>
    ''' True when the licence check left a product version other than the demo.
    ''' </summary>
    Public ReadOnly Property IsActivated As Boolean
        Get
            Return Version <> nsEngine.Activation.ProductVersionType.DEMO
        End Get
    End Property

End Class
