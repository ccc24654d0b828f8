Namespace applicationupdates

''' <summary>
''' Handler signatures for the update-manifest service's completion events. Check e.Error and
''' e.Cancelled before reading e.Result.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub CreateLocalizedManifestCompletedEventHandler(ByVal sender As Object, ByVal e As CreateLocalizedManifestCompletedEventArgs)

''' <summary>
''' CreateUpdateManifest1 has its own delegate and argument class, apart from CreateUpdateManifest
''' below, so a handler whose e is typed for one of them does not fit the other's event.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub CreateUpdateManifest1CompletedEventHandler(ByVal sender As Object, ByVal e As CreateUpdateManifest1CompletedEventArgs)

''' <summary>
''' A handler of this type gets the outcome of CreateUpdateManifest through e, while sender is typed
''' only as Object and needs a cast before any member use.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub CreateUpdateManifestCompletedEventHandler(ByVal sender As Object, ByVal e As CreateUpdateManifestCompletedEventArgs)

''' <summary>
''' GetUpdateManifest completion arrives through this signature, with an argument class of its own.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub GetUpdateManifestCompletedEventHandler(ByVal sender As Object, ByVal e As GetUpdateManifestCompletedEventArgs)

''' <summary>
''' Like every delegate here, it carries the GeneratedCode attribute naming System.Web.Services as
''' the tool that produced it.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub RequireNewInstallerCompletedEventHandler(ByVal sender As Object, ByVal e As RequireNewInstallerCompletedEventArgs)

End Namespace
