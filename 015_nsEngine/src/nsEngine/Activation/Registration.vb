Namespace nsEngine
    ''' <summary>
    ''' Book publishers whose book mode still opens the telnet listener.
    ''' </summary>
    Public Enum Publishers As Short
        selnero = 0
        henry_miretor = 1
    End Enum

    ''' <summary>
    ''' The book publisher whose demo leaves out ARP (book publisher code 2).
    ''' </summary>
    Public Enum SelneroPublisher As Short
        SelneroARP = 2
    End Enum

    Public Module Registration
        ''' <summary>
        ''' Drops the product registration: Setup.ini goes back to demo mode and the engine runs
        ''' the demo product and command set until a later activation check passes.
        ''' </summary>
        Public Sub ClearRegistrationInformation()
            saveini("General", "demomode", "true", String.Concat(gblUserPath, "Setup.ini"))
            SingleProductVersion = Activation.ProductVersionType.DEMO
            gblProductSku = Licensing.ActivationManager.GetSkuForVersion(SingleProductVersion)
            useDemoCommandSet = True
        End Sub
    End Module
End Namespace
