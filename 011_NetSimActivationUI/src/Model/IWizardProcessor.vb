' Contract for driving a wizard: it exposes the current screen and runs or checks forward and
' backward moves.
Namespace Model 
    Public Interface IWizardProcessor

#Region "Property Methods "
        ReadOnly Property CurrentScreen As IWizardScreen
#End Region


#Region "Functional Methods "

        Sub ExecuteNext()
        Function CanExecuteNext() As Boolean

        Sub ExecutePrevious()
        Function CanExecutePrevious() As Boolean

#End Region

    End Interface

End Namespace
