' Forwards selection and double-click events from the lab tree to the LabTreeViewModel found in
' DataContext. Each handler only acts when the node's data is a DataRowView and the view model is
' present; otherwise it returns without doing anything.
Imports System.Windows
Imports System.Windows.Controls

Namespace View
Public Class LabTreeViewControl

    ''' <summary>
    ''' Selection reports the row to the view model through SelectItem.
    ''' </summary>
    Private Sub LabTreeView_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles LabTreeView.SelectedItemChanged
        Dim treeView = DirectCast(sender, TreeView)
        Dim selectedPackageVersion = TryCast(treeView.SelectedItem, System.Data.DataRowView)
        Dim labViewModel = TryCast(Me.DataContext, ViewModel.LabTreeViewModel)
        If selectedPackageVersion Is Nothing OrElse labViewModel Is Nothing Then Exit Sub
        labViewModel.SelectItem(selectedPackageVersion)
    End Sub

    ''' <summary>
    ''' The sender is the clicked TreeViewItem, so the row is read from its Header instead of from
    ''' the tree's SelectedItem, and it is passed on through ExecuteItem.
    ''' </summary>
    Private Sub OnTreeNodeDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim treeNode = TryCast(sender, TreeViewItem)
        Dim labViewModel = TryCast(Me.DataContext, ViewModel.LabTreeViewModel)
        If treeNode Is Nothing OrElse labViewModel Is Nothing Then Exit Sub
        Dim selectedPackageVersion = TryCast(treeNode.Header, System.Data.DataRowView)
        If selectedPackageVersion Is Nothing Then Exit Sub

        labViewModel.ExecuteItem(selectedPackageVersion)
    End Sub

End Class
End Namespace
