Namespace NetsimAccess
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub IsValidNetsimProductCompletedEventHandler(ByVal sender As Object, ByVal e As IsValidNetsimProductCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub RetrieveCommandSetLicenseFile1CompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveCommandSetLicenseFile1CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub RetrieveCommandSetLicenseFile2CompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveCommandSetLicenseFile2CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub RetrieveCommandSetLicenseFileCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveCommandSetLicenseFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub RetrieveTimedLicenseFileCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveTimedLicenseFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub RetrieveVersionXmlFile1CompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveVersionXmlFile1CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub RetrieveVersionXmlFileCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveVersionXmlFileCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub UpdateLastUsedTimeCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateLastUsedTimeCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub ValidateSelneroAccountCompletedEventHandler(ByVal sender As Object, ByVal e As ValidateSelneroAccountCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub activateProductNonBEE1CompletedEventHandler(ByVal sender As Object, ByVal e As activateProductNonBEE1CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub activateProductNonBEE2CompletedEventHandler(ByVal sender As Object, ByVal e As activateProductNonBEE2CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub activateProductNonBEECompletedEventHandler(ByVal sender As Object, ByVal e As activateProductNonBEECompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub customerPurchasedProductCompletedEventHandler(ByVal sender As Object, ByVal e As customerPurchasedProductCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getAssemblyVersion1CompletedEventHandler(ByVal sender As Object, ByVal e As getAssemblyVersion1CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getAssemblyVersionCompletedEventHandler(ByVal sender As Object, ByVal e As getAssemblyVersionCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getCommandDatabaseHash1CompletedEventHandler(ByVal sender As Object, ByVal e As getCommandDatabaseHash1CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getCommandDatabaseHash2CompletedEventHandler(ByVal sender As Object, ByVal e As getCommandDatabaseHash2CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getCommandDatabaseHashCompletedEventHandler(ByVal sender As Object, ByVal e As getCommandDatabaseHashCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub getUsersActivatedStandAloneProductsCompletedEventHandler(ByVal sender As Object, ByVal e As getUsersActivatedStandAloneProductsCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub isAuthorizedForContent2CompletedEventHandler(ByVal sender As Object, ByVal e As isAuthorizedForContent2CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub isAuthorizedForContentCompletedEventHandler(ByVal sender As Object, ByVal e As isAuthorizedForContentCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub retrieveCommandSet1CompletedEventHandler(ByVal sender As Object, ByVal e As retrieveCommandSet1CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub retrieveCommandSetCompletedEventHandler(ByVal sender As Object, ByVal e As retrieveCommandSetCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub retrieveDemoCommandSetCompletedEventHandler(ByVal sender As Object, ByVal e As retrieveDemoCommandSetCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub retrieveLicenseServerCommandSet1CompletedEventHandler(ByVal sender As Object, ByVal e As retrieveLicenseServerCommandSet1CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub retrieveLicenseServerCommandSet2CompletedEventHandler(ByVal sender As Object, ByVal e As retrieveLicenseServerCommandSet2CompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.6.1055.0")>  _
    Public Delegate Sub retrieveLicenseServerCommandSetCompletedEventHandler(ByVal sender As Object, ByVal e As retrieveLicenseServerCommandSetCompletedEventArgs)
    
End Namespace
