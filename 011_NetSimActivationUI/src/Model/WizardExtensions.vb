' Picks the first wizard screen in a sequence whose runtime type is T, derives from T or
' implements T.
Namespace Model

    Module WizardExtensions

        <System.Runtime.CompilerServices.Extension()>
        Public Function GetInstance(Of T)(screens As IEnumerable(Of IWizardScreen)) As IWizardScreen

            For Each screen In screens
                If TypeOf screen Is T Then
                    Return screen
                End If
            Next

            ' Reached when the sequence is empty or no screen matches.
            Return Nothing
        End Function

    End Module

End Namespace
