''' <summary>
''' Holds one selection record: a device string, an integer option count and a list of selected
''' option strings, all plain read-write properties with no checks. NumberOfOptions is not tied to
''' SelectedOptions.Count, and SelectedOptions is Nothing until assigned.
''' </summary>
Public Class DeviceSelection
    Private _Device As String
    Property Device() As String
        Get
            Return _Device
        End Get
        Set(ByVal value As String)
            _Device = value
        End Set
    End Property

    Private _NumberOfOptions As Integer
    Property NumberOfOptions() As Integer
        Get
            Return _NumberOfOptions
        End Get
        Set(ByVal value As Integer)
            _NumberOfOptions = value
        End Set
    End Property

    Private _SelectedOptions As List(Of String)
    Property SelectedOptions() As List(Of String)
        Get
            Return _SelectedOptions
        End Get
        Set(ByVal value As List(Of String))
            _SelectedOptions = value
        End Set
    End Property

End Class
