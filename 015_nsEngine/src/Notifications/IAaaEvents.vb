Namespace Notifications
    ''' <summary>
    ''' The device whose virtual templates PPPoE sessions are attached to.
    ''' </summary>
    Friend Interface IAaaEvents
        Inherits Ui.INotifyChanges
        ReadOnly Property VirtualTemplates As IEnumerable(Of nsEngine.[global].int_type)
    End Interface
End Namespace
