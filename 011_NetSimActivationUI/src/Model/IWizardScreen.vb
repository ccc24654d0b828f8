' Contract for one wizard screen that reports whether it allows forward or backward moves and
' chooses its neighbouring screens.
Imports System.Collections.Generic

Namespace Model 

    Public Interface IWizardScreen
        Function CanContinue() As Boolean
        Function CanGoBack() As Boolean
        ''' <summary>
        ''' The chosen neighbour is taken from the screens passed in and handed back through the
        ''' ByRef argument, not as a return value.
        ''' </summary>
        Sub SetPreviousScreen(screens As IEnumerable(Of IWizardScreen), ByRef previousScreen As IWizardScreen)
        Sub SetNextScreen(screens As IEnumerable(Of IWizardScreen), ByRef nextScreen As IWizardScreen)
    End Interface

End Namespace
