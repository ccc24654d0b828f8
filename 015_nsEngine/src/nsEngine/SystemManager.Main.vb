Namespace nsEngine
    Partial Public Class SystemManager
        ''' <summary>
        ''' Runs the licence check again (start-up with stored credentials, the main window's hourly
        ''' check); True when it leaves a licensed product, False when the engine runs the demo.
        ''' </summary>
        Public Function CheckActivation() As Boolean
            mActivationManager.RunActivationCheck()
            DemoMode = IsDemo
            Return Not IsDemo
        End Function

        ''' <summary>
        ''' Drops the registration: the engine runs the demo until a later check passes.
        ''' </summary>
        Public Sub Deactivate()
            mActivationManager.DeactivateProduct()
            DemoMode = IsDemo
        End Sub

        ''' <summary>
        ''' The SKUs of the activated products (the user's keys the licence check confirmed).
        ''' </summary>
        Public Function GetActivatedSkus() As List(Of String)
            Return mActivationManager.AvailableProducts.Select(Function(p) p.Sku).ToList()
        End Function
    End Class
End Namespace
