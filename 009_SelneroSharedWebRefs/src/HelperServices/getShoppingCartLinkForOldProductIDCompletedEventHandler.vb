' Handler signature for completion of the asynchronous shopping-cart-link-for-old-product-ID
' request, receiving the sender and its typed arguments.
Option Explicit On
Option Strict On

Namespace HelperServices
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")> _
    Public Delegate Sub getShoppingCartLinkForOldProductIDCompletedEventHandler( _
	ByVal sender As Object, _
	ByVal e As getShoppingCartLinkForOldProductIDCompletedEventArgs)
End Namespace
