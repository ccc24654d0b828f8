' Completion arguments for the asynchronous getAuthorsTests call, holding the reply array and
' returning its first element as a TestInfo array after verifying success.
Option Explicit On
Option Strict On

Namespace UserAccessServices
    <System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"), _
 System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class getAuthorsTestsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Friend constructor: only this assembly creates instances, passing the reply values plus
        ''' the error, cancellation flag and caller state.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As TestInfo()
            Get
                ' Throws instead of returning if the call failed or was cancelled.
                Me.RaiseExceptionIfNecessary
                ' Only element zero is read; a Nothing there yields Nothing, and a non-TestInfo
                ' array raises InvalidCastException.
                Return CType(Me.results(0),TestInfo())
            End Get
        End Property
    End Class

End Namespace
