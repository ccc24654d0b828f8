' A WPF Button that records the nvTabitem given at construction and hands it back through a
' read-only property.
Imports Selnero.NetworkDesigner.Miscellaneous

Partial Public Class nvButton
    Inherits System.Windows.Controls.Button

#Region " Private Members "

    Private m_ParentTabitem As nvTabitem

#End Region

#Region " Constructor "

    ''' <summary>
    ''' The tab item is stored without any check, so Nothing is kept as given.
    ''' </summary>
    Public Sub New(ByVal _ParentTabitem As nvTabitem)
        Me.InitializeComponent()

        ' Insert code required on object creation below this point.
        Me.m_ParentTabitem = _ParentTabitem
    End Sub

#End Region

#Region " Public Properties "

    Public ReadOnly Property ParentTabitem() As nvTabitem
        Get
            Return m_ParentTabitem
        End Get
    End Property

#End Region


End Class
