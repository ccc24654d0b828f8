''' <summary>
''' The designer's view of the running WPF application. Current is the inherited
''' System.Windows.Application.Current; HandleException hands an error to the host program's own
''' Application.HandleException (NetSim's App.vb), which logs it and shows it to the user.
''' </summary>
Friend MustInherit Class Application
    Inherits System.Windows.Application

    Public Shared Sub HandleException(ByVal sender As Object, ByVal ex As Exception)
        Current.GetType().GetMethod("HandleException").Invoke(Current, New Object() {sender, ex})
    End Sub

End Class
