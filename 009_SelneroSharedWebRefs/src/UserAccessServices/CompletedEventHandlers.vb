Option Explicit On
Option Strict On

Namespace UserAccessServices

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub userLoginCompletedEventHandler(ByVal sender As Object, ByVal e As userLoginCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub userLogin1CompletedEventHandler(ByVal sender As Object, ByVal e As userLogin1CompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub authenticateAuthorCompletedEventHandler(ByVal sender As Object, ByVal e As authenticateAuthorCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub isAuthorizedForContentCompletedEventHandler(ByVal sender As Object, ByVal e As isAuthorizedForContentCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub runtimeIsAuthorizedForContentCompletedEventHandler(ByVal sender As Object, ByVal e As runtimeIsAuthorizedForContentCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub activateProductCompletedEventHandler(ByVal sender As Object, ByVal e As activateProductCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub activateProductNonBEECompletedEventHandler(ByVal sender As Object, ByVal e As activateProductNonBEECompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub UpdateMailingAddressCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateMailingAddressCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub subitBugReport2CompletedEventHandler(ByVal sender As Object, ByVal e As subitBugReport2CompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub submitBugReport2CompletedEventHandler(ByVal sender As Object, ByVal e As submitBugReport2CompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub SubmitFeedbackCompletedEventHandler(ByVal sender As Object, ByVal e As SubmitFeedbackCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub submitBugReportCompletedEventHandler(ByVal sender As Object, ByVal e As submitBugReportCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub isLicenseIssuedForActivationKeyCompletedEventHandler(ByVal sender As Object, ByVal e As isLicenseIssuedForActivationKeyCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub deleteLicenseCompletedEventHandler(ByVal sender As Object, ByVal e As deleteLicenseCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub getUsersActivatedStandAloneProductsCompletedEventHandler(ByVal sender As Object, ByVal e As getUsersActivatedStandAloneProductsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub getAvailableTestsCompletedEventHandler(ByVal sender As Object, ByVal e As getAvailableTestsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub getAuthorsTestsCompletedEventHandler(ByVal sender As Object, ByVal e As getAuthorsTestsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub getVendorsCompletedEventHandler(ByVal sender As Object, ByVal e As getVendorsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub getCertsTestsCompletedEventHandler(ByVal sender As Object, ByVal e As getCertsTestsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub getVendorsCertsCompletedEventHandler(ByVal sender As Object, ByVal e As getVendorsCertsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub getVendorsTestsCompletedEventHandler(ByVal sender As Object, ByVal e As getVendorsTestsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub encryptedUserLoginCompletedEventHandler(ByVal sender As Object, ByVal e As encryptedUserLoginCompletedEventArgs)
End Namespace
