' Displays the progress of the IProgressOperation passed to the constructor. Current, Total and
' CurrentTask read straight from that operation. Each operation event is re-raised as
' PropertyChanged with the matching property name, so listeners re-read the value. The operation
' starts only after the window loads. Completion either closes the window or enables OK, and an
' error shows a message on the UI thread and then closes.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Forms
Imports System.Windows
Partial Public Class ProgressBar
    Implements INotifyPropertyChanged

    Public ReadOnly Property Current As Integer
        Get
            Return mOperation.Current
        End Get
    End Property

    Public ReadOnly Property Total As Integer
        Get
            Return mOperation.Total
        End Get
    End Property

    Public ReadOnly Property CurrentTask As String
        Get
            Return mOperation.CurrentTask
        End Get
    End Property

    Private WithEvents mOperation As IProgressOperation


    Public Sub New(ByVal pOperation As IProgressOperation)
        ' This is set before InitializeComponent because the property getters dereference
        ' mOperation.
        mOperation = pOperation

        InitializeComponent()

        TipText.Text = Common.GetRandomTip
    End Sub

    Private Sub mOperation_Complete() Handles mOperation.Complete
        ' IsChecked is a nullable Boolean, so an unset checkbox counts as not checked and OK is
        ' enabled instead.
        If CloseCheckbox.IsChecked Then
            Me.Close()
        Else
            OkButton.IsEnabled = True
        End If
    End Sub

    Private Sub mOperation_CurrentTaskChanged() Handles mOperation.CurrentTaskChanged
        MyPropertyChanged("CurrentTask")
    End Sub

    Private Sub mOperation_ErrorOccured(ByVal pError As String) Handles mOperation.ErrorOccured
        ' When the error is raised off the UI thread, the handler re-invokes itself synchronously
        ' through the Dispatcher with the same text, so the message box and Close run on the
        ' window's thread.
        If Me.Dispatcher.Thread.ManagedThreadId = Thread.CurrentThread.ManagedThreadId Then

            NetSimMessageBox.Show("NetSim encountered an error loading your configuration: " & vbNewLine & vbNewLine & pError, "Selnero NetSim", System.Windows.MessageBoxButton.OK, MessageBoxImage.Error)
            Me.Close()
        Else
            Me.Dispatcher.Invoke(New Action(Of String)(AddressOf Me.mOperation_ErrorOccured), pError)
        End If
    End Sub

    Private Sub mOperation_ProgressChanged() Handles mOperation.ProgressChanged
        MyPropertyChanged("Current")
    End Sub

    Private Sub mOperation_ProgressTotalChanged() Handles mOperation.ProgressTotalChanged
        MyPropertyChanged("Total")
    End Sub

    Public Event PropertyChanged(ByVal obj As Object, ByVal ex As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The name must match a property exactly, or listeners will not refresh it.
    ''' </summary>
    Public Sub MyPropertyChanged(ByVal pPropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pPropertyName))
    End Sub

    Private Sub ProgressBar_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' The operation is started here rather than in the constructor, so its events reach a
        ' window that has already loaded.
        mOperation.Start()
    End Sub

    Private Sub OkButton_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles OkButton.Click
        Close()
    End Sub
End Class
