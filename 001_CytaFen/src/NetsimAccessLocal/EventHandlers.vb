Namespace NetsimAccessLocal

    Public Delegate Sub retrieveLicenseServerCommandSetCompletedEventHandler(ByVal sender As Object, ByVal e As retrieveLicenseServerCommandSetCompletedEventArgs)

    Public Delegate Sub retrieveLicenseServerCommandSet1CompletedEventHandler(ByVal sender As Object, ByVal e As retrieveLicenseServerCommandSet1CompletedEventArgs)

    Public Delegate Sub retrieveDemoCommandSetCompletedEventHandler(ByVal sender As Object, ByVal e As retrieveDemoCommandSetCompletedEventArgs)

    Public Delegate Sub retrieveCommandSetCompletedEventHandler(ByVal sender As Object, ByVal e As retrieveCommandSetCompletedEventArgs)

    Public Delegate Sub activateProductNonBeeCompletedEventHandler(ByVal sender As Object, ByVal e As activateProductNonBeeCompletedEventArgs)

    Public Delegate Sub activateProductNonBee2CompletedEventHandler(ByVal sender As Object, ByVal e As activateProductNonBee2CompletedEventArgs)

    Public Delegate Sub isAuthorizedForContentCompletedEventHandler(ByVal sender As Object, ByVal e As isAuthorizedForContentCompletedEventArgs)

    Public Delegate Sub isAuthorizedForContent2CompletedEventHandler(ByVal sender As Object, ByVal e As isAuthorizedForContent2CompletedEventArgs)

    Public Delegate Sub getCommandDatabaseHashCompletedEventHandler(ByVal sender As Object, ByVal e As getCommandDatabaseHashCompletedEventArgs)

    Public Delegate Sub getCommandDatabaseHash1CompletedEventHandler(ByVal sender As Object, ByVal e As getCommandDatabaseHash1CompletedEventArgs)

    Public Delegate Sub getCommandDatabaseHash2CompletedEventHandler(ByVal sender As Object, ByVal e As getCommandDatabaseHash2CompletedEventArgs)

    Public Delegate Sub getAssemblyVersionCompletedEventHandler(ByVal sender As Object, ByVal e As getAssemblyVersionCompletedEventArgs)

    Public Delegate Sub getAssemblyVersion1CompletedEventHandler(ByVal sender As Object, ByVal e As getAssemblyVersion1CompletedEventArgs)

    Public Delegate Sub customerPurchasedProductCompletedEventHandler(ByVal sender As Object, ByVal e As customerPurchasedProductCompletedEventArgs)

End Namespace
