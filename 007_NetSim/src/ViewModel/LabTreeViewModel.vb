' Exposes the lab tree DataSet to a view and turns row selections into typed events. The
' constructor loads the tree once from the provider. Refresh reloads it and signals a LabTreeData
' property change, and its SKU overload updates the provider first. Selecting or executing a row
' stores it as the current item and raises an event. The event's LabItemEventArgs are built from
' the row's ID, Name, RowType and parent columns.
Namespace ViewModel
Public Class LabTreeViewModel
    Inherits ViewModelBase

    Protected mLabDataProvider As ILabTreeDataProvider
    Protected mTreeData As System.Data.DataSet
    Protected mSelectedItem As DataRowView

#Region " Public Interface "

    Public ReadOnly Property LabTreeData As System.Data.DataSet
        Get
            Return mTreeData
        End Get
    End Property

    Public ReadOnly Property SelectedLabDescription As String
        Get
            ' Only lab rows (RowType 3) carry a description; with no selection, or with a pack or
            ' section row, the result is an empty string.
            If Not mSelectedItem Is Nothing AndAlso mSelectedItem("RowType") = 3 Then
                Return mSelectedItem("Description")
            End If
            Return String.Empty
        End Get
    End Property

    Public Sub New(header As String, labDataProvider As ILabTreeDataProvider)
        If labDataProvider Is Nothing Then Throw New ArgumentNullException("labDataProvider")
        mLabDataProvider = labDataProvider
        mTreeData = labDataProvider.GetDataSet()
        Me.DisplayName = header
    End Sub

    ''' <summary>
    ''' item must not be Nothing, because GetLabItemEventArgs indexes it before the event is raised;
    ''' if that throws, mSelectedItem has already been replaced.
    ''' </summary>
    Public Sub SelectItem(item As DataRowView)
        mSelectedItem = item
        RaiseEvent SelectedItemChanged(Me, GetLabItemEventArgs(item))
    End Sub

    Public Sub ExecuteItem(item As DataRowView)
        mSelectedItem = item
        RaiseEvent SelectedItemExecuted(Me, GetLabItemEventArgs(item))
    End Sub

    Private Function GetLabItemEventArgs(itemRow As DataRowView) As LabItemEventArgs
        ' IDs are read as Guid, so rows must hold Guid values in ID and in whichever parent column
        ' the row type selects below.
        Dim id As Guid = itemRow("ID")
        Dim name As String = itemRow.Item("Name")
        Dim itemType As LabItemTypeEnum = GetTypeFromRowType(itemRow("RowType"))

        Dim args As New LabItemEventArgs(id, name, itemType)

        If itemType = LabItemTypeEnum.LabPack Then
            args.ParentID = itemRow("ProductID")
        ElseIf itemType = LabItemTypeEnum.Section Then
            args.ParentID = itemRow("LabPackID")
        ElseIf itemType = LabItemTypeEnum.Lab Then
            args.ParentID = itemRow("LabSectionID")
            ' IsLocked is true only when the column equals "1"; pack and section args keep the
            ' constructor default of True.
            args.IsLocked = (itemRow("IsLocked") = "1")
            args.Description = itemRow("Description")

        End If

        Return args
    End Function

    Private Function GetTypeFromRowType(rowType As String) As LabItemTypeEnum
        'RowType 1,2,3 = LabPack, Section, Lab
        Select Case rowType
            Case "1"
                Return LabItemTypeEnum.LabPack
            Case "2"
                Return LabItemTypeEnum.Section
            Case "3"
                Return LabItemTypeEnum.Lab
            Case Else
                Throw New ArgumentOutOfRangeException("itemTypeString", "Parameter is not within the range of expected values.")
        End Select

    End Function

    Public Sub Refresh()
        mTreeData = mLabDataProvider.GetDataSet()
        NotifyPropertyChanged("LabTreeData")
    End Sub

    Public Sub Refresh(activatedSkus As List(Of String))
        ' The provider is updated before the reload so that the GetDataSet call inside Refresh
        ' uses the new SKU list.
        mLabDataProvider.SetActivatedSkus(activatedSkus)
        Refresh()
    End Sub

    Public Event SelectedItemChanged As EventHandler(Of LabItemEventArgs)
    Public Event SelectedItemExecuted As EventHandler(Of LabItemEventArgs)

#End Region

End Class

Public Class LabItemEventArgs
    Inherits System.EventArgs

    Public Property ParentID As Guid
    Public Property ID As Guid
    Public Property Name As String
    Public Property ItemType As LabItemTypeEnum
    Public Property IsLocked As Boolean
    Public Property Description As String

    Public Sub New(id As Guid, name As String, itemType As LabItemTypeEnum)
        ' IsLocked defaults to True when not given.
        Me.New(id, name, itemType, True)
    End Sub
    Public Sub New(id As Guid, name As String, itemType As LabItemTypeEnum, isLocked As Boolean)
        Me.ID = id
        Me.Name = name
        Me.ItemType = itemType
        Me.IsLocked = isLocked
    End Sub
End Class
End Namespace
