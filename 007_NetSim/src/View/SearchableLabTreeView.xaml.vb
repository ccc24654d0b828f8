' Wraps a lab tree with a search box and forwards tree events to the SearchableLabTreeViewModel in
' DataContext. The box uses the text "Search Labs" as a placeholder: it is cleared when the box
' gains focus and restored when focus leaves an empty box. Selection calls SelectItem and
' double-click calls ExecuteItem, each only when a DataRowView row and the view model are both
' present.
Imports System.Windows
Imports System.Windows.Controls

Namespace View
Public Class SearchableLabTreeView

    ''' <summary>
    ''' Placeholder text is compared literally, so a user who types exactly "Search Labs" will also
    ''' see it cleared on the next focus.
    ''' </summary>
    Private Sub SearchLabs_GotFocus(sender As Object, e As RoutedEventArgs) Handles SearchLabs.GotFocus
        If SearchLabs.Text = "Search Labs" Then
            SearchLabs.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Only an empty box gets the placeholder back; any other text is kept.
    ''' </summary>
    Private Sub SearchLabs_LostFocus(sender As Object, e As RoutedEventArgs) Handles SearchLabs.LostFocus
        If SearchLabs.Text = "" Then
            SearchLabs.Text = "Search Labs"
        End If
    End Sub

    Private Sub LabTreeView_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles LabTreeView.SelectedItemChanged
        Dim treeView = DirectCast(sender, TreeView)
        Dim selectedPackageVersion = TryCast(treeView.SelectedItem, System.Data.DataRowView)
        Dim labViewModel = TryCast(Me.DataContext, ViewModel.SearchableLabTreeViewModel)
        If selectedPackageVersion Is Nothing OrElse labViewModel Is Nothing Then Exit Sub
        labViewModel.SelectItem(selectedPackageVersion)
    End Sub

    ''' <summary>
    ''' Reads the row from the clicked TreeViewItem's Header rather than from the tree's
    ''' SelectedItem.
    ''' </summary>
    Private Sub OnTreeNodeDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        Dim treeNode = TryCast(sender, TreeViewItem)
        Dim labViewModel = TryCast(Me.DataContext, ViewModel.SearchableLabTreeViewModel)
        If treeNode Is Nothing OrElse labViewModel Is Nothing Then Exit Sub
        Dim selectedPackageVersion = TryCast(treeNode.Header, System.Data.DataRowView)
        If selectedPackageVersion Is Nothing Then Exit Sub

        labViewModel.ExecuteItem(selectedPackageVersion)
    End Sub
End Class
End Namespace
