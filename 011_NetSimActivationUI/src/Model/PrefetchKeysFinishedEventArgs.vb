Imports nsEngine.Activation

Namespace Model

    ''' <summary>
    ''' Event Args when the prefetching of license keys is finished
    ''' </summary>
    Public Class PrefetchKeysFinishedEventArgs
        Inherits EventArgs

        'IEnumerable could be another product
        Public Property Keys As IEnumerable(Of nsEngine.Activation.Product)

        Public Sub New(keys As IEnumerable(Of nsEngine.Activation.Product))
            ' Keeps the sequence itself, not a copy, so a lazy query reruns per enumeration.
            Me.Keys = keys
        End Sub

    End Class

End Namespace
