' Declares one completion-callback delegate per asynchronous web service operation in this
' namespace. Each delegate takes the sender and an event-args object named after the same
' operation, so a subscriber is typed to exactly one operation's completion. The delegates carry
' no logic of their own.
Namespace LabAccessLocal

''' <summary>
''' GetDBDescription1 and GetDBDescription below are two distinct operations, each with its own args
''' type, so a handler written for one cannot be attached to the other.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub GetDBDescription1CompletedEventHandler(ByVal sender As Object, ByVal e As GetDBDescription1CompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub GetDBDescriptionCompletedEventHandler(ByVal sender As Object, ByVal e As GetDBDescriptionCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub GetDBRecordsCompletedEventHandler(ByVal sender As Object, ByVal e As GetDBRecordsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub GetLabPackHashCompletedEventHandler(ByVal sender As Object, ByVal e As GetLabPackHashCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub RetrieveEcommerceSkusCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveEcommerceSkusCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub RetrieveLabPackCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveLabPackCompletedEventArgs)

''' <summary>
''' RetrieveLabPackList, RetrieveLabPacks and RetrieveLabPack each have their own handler type, so
''' pick the one whose args type matches the operation being awaited.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub RetrieveLabPackListCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveLabPackListCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.18408")> _
Public Delegate Sub RetrieveLabPacksCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveLabPacksCompletedEventArgs)

End Namespace
