' Contract for an object that can show a proxy settings window.
Namespace Model 
        Public Interface IConfigureProxyHandler
        Sub ShowProxyWindow()
    End Interface

End Namespace
