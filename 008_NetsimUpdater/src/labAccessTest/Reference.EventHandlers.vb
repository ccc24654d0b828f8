Namespace labAccessTest

''' <summary>
''' Handler signatures for this lab access service's completion events. Check e.Error and
''' e.Cancelled before reading e.Result.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub GetDBDescription1CompletedEventHandler(ByVal sender As Object, ByVal e As GetDBDescription1CompletedEventArgs)

''' <summary>
''' GetDBDescription1 and GetDBDescription below each have a separate delegate and argument class,
''' so their events take handlers with different e types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub GetDBDescriptionCompletedEventHandler(ByVal sender As Object, ByVal e As GetDBDescriptionCompletedEventArgs)

''' <summary>
''' GetDBRecordBytes, GetDBRecordsBytes and RetrieveLabList have handlers here but not in
''' LabAccessLocal.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub GetDBRecordBytesCompletedEventHandler(ByVal sender As Object, ByVal e As GetDBRecordBytesCompletedEventArgs)

''' <summary>
''' GetDBRecordsBytes is a different operation from GetDBRecordBytes above, and its completion
''' arrives with its own argument class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub GetDBRecordsBytesCompletedEventHandler(ByVal sender As Object, ByVal e As GetDBRecordsBytesCompletedEventArgs)

''' <summary>
''' A GetDBRecords handler reads its outcome from GetDBRecordsCompletedEventArgs, not from the
''' argument types of the Bytes variants.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub GetDBRecordsCompletedEventHandler(ByVal sender As Object, ByVal e As GetDBRecordsCompletedEventArgs)

''' <summary>
''' GetLabPackHash completion is delivered through e, and sender is typed only as Object.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub GetLabPackHashCompletedEventHandler(ByVal sender As Object, ByVal e As GetLabPackHashCompletedEventArgs)

''' <summary>
''' RetrieveEcommerceSkus completion uses its own argument class, like every other delegate in this
''' namespace.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub RetrieveEcommerceSkusCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveEcommerceSkusCompletedEventArgs)

''' <summary>
''' The argument types belong to this namespace, so handlers cannot be shared with the labaccess or
''' LabAccessLocal events.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub RetrieveLabListCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveLabListCompletedEventArgs)

''' <summary>
''' RetrieveLabPack, RetrieveLabPackList and RetrieveLabPacks have three separate delegates, so a
''' handler attached to one event never receives the others' completions.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub RetrieveLabPackCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveLabPackCompletedEventArgs)

''' <summary>
''' RetrieveLabPackList results come through RetrieveLabPackListCompletedEventArgs, not the
''' single-pack argument class above.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub RetrieveLabPackListCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveLabPackListCompletedEventArgs)

''' <summary>
''' RetrieveLabPacks is the last completion signature here, and it also pairs with an argument class
''' of the same name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
Public Delegate Sub RetrieveLabPacksCompletedEventHandler(ByVal sender As Object, ByVal e As RetrieveLabPacksCompletedEventArgs)

End Namespace
