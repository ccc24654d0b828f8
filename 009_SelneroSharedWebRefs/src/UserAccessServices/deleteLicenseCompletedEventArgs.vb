' Completion arguments for the asynchronous license deletion, keeping the raw reply array and
' exposing its first element as a Boolean only after confirming the call succeeded.
Option Strict On
Option Explicit On

Namespace UserAccessServices

    <System.Diagnostics.DebuggerStepThrough(), _
    System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1"), _
    System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class deleteLicenseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly can build one; the base class records the error,
        ''' cancellation flag and caller state.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws when the call failed or was cancelled, so check Error and Cancelled
                ' before reading Result.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class

End Namespace
