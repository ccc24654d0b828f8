' Steps a tip window through a list of tip series, each holding ordered tips, by tracking the
' current series and the current tip. Next and Back move within a series and across series
' boundaries. Each tip change removes the previous highlight adorners and adds the new tip's
' BoundingBoxAdorner objects to the adorner layers of their elements. A series change also raises
' TipSeriesChanged, and a handler may substitute a series, which is then swapped into the list at
' the same position. Passing the last tip raises CloseExecuted, and OnRequestClose removes the
' adorners and stores DisableTips in user settings.
Imports System.Windows.Documents

Namespace ViewModel
Public Class TipWindowViewModel
    Inherits WorkspaceViewModel

#Region "Construction"

    ''' <summary>
    ''' Wraps a single series in a one-element list.
    ''' </summary>
    Public Sub New(tipSeries As TipSeries)
        Me.New(New List(Of TipSeries)({tipSeries}))
    End Sub

    ''' <summary>
    ''' The list must be non-empty, and its first series must contain at least one tip for Tips(0)
    ''' to succeed.
    ''' </summary>
    Public Sub New(tips As List(Of TipSeries))
        If tips Is Nothing Then Throw New ArgumentNullException("tips")
        If tips.Count = 0 Then Throw New ArgumentException("Parameter tips is empty.")

        mTips = tips
        mCurrentTipSeries = mTips(0)
        mCurrentTip = mCurrentTipSeries.Tips(0)

        ' Must exist before OnTipChanged runs, since that method iterates it.
        mActiveAdorners = New List(Of Adorner)

        'Init variables
        mDisableTips = Common.MyUserSettings.DisableTips

        ' The field was assigned directly rather than through CurrentTip, so the first tip's
        ' adorners are shown here.
        OnTipChanged(mCurrentTip)
    End Sub

#End Region


#Region "Fields"

    ''' <summary>
    ''' Handlers may replace NewTipSeries on the event args to substitute the series being shown.
    ''' </summary>
    Public Event TipSeriesChanged As EventHandler(Of TipSeriesChangedEventArgs)
    Public Event CloseExecuted()
    Private mDisableTips As Boolean
    Private mCurrentTip As Tip
    Private mCurrentTipSeries As TipSeries
    Private mTips As List(Of TipSeries)

    ''' <summary>
    ''' Holds the adorners currently on screen so the next tip change can remove them.
    ''' </summary>
    Private mActiveAdorners As List(Of Adorner)

    Private mNextCommand As System.Windows.Input.ICommand
    Private mBackCommand As System.Windows.Input.ICommand

#End Region

#Region "Properties"

    Public ReadOnly Property Title As String
        Get
            ' IndexOf returns -1 while the current tip does not belong to the current series, such
            ' as between the two assignments in ExecuteNextCommand; the title then shows position
            ' 1. Example: the third of 4 tips in series "X" gives "X Component Tips - 3 of 4".
            If mCurrentTipSeries.Tips.IndexOf(mCurrentTip) = -1 Then
                Return String.Format("{0} Component Tips - {1} of {2}", mCurrentTipSeries.SeriesName, 1, mCurrentTipSeries.Tips.Count)
            End If
            Return String.Format("{0} Component Tips - {1} of {2}", mCurrentTipSeries.SeriesName, mCurrentTipSeries.Tips.IndexOf(mCurrentTip) + 1, mCurrentTipSeries.Tips.Count)
        End Get
    End Property

    Public Property DisableTips As Boolean
        Get
            Return mDisableTips
        End Get
        Set(value As Boolean)
            mDisableTips = value
            Me.NotifyPropertyChanged("DisableTips")
        End Set
    End Property

    Property CurrentTip As Tip
        Set(ByVal value As Tip)
            ' The comparison is by reference, so assigning the same tip again raises no
            ' notifications and leaves the adorners alone.
            If value Is mCurrentTip Then Exit Property
            mCurrentTip = value
            Me.NotifyPropertyChanged("CurrentTip")
            Me.NotifyPropertyChanged("Title")
            OnTipChanged(mCurrentTip)
        End Set
        Get
            Return mCurrentTip
        End Get
    End Property

    Property CurrentTipSeries As TipSeries
        Set(ByVal value As TipSeries)
            ' As with CurrentTip, assigning the same series again does nothing.
            If value Is mCurrentTipSeries Then Exit Property
            mCurrentTipSeries = value
            Me.NotifyPropertyChanged("CurrentTipSeries")
            Me.NotifyPropertyChanged("Title")
            OnTipSeriesChanged(mCurrentTipSeries)
        End Set
        Get
            Return mCurrentTipSeries
        End Get
    End Property

    Public ReadOnly Property NextText As String
        Get
            ' "Close" appears only at the last tip of the last series.
            If mCurrentTipSeries.Tips.IndexOf(mCurrentTip) = (mCurrentTipSeries.Tips.Count - 1) AndAlso mTips.IndexOf(mCurrentTipSeries) = mTips.Count - 1 Then
                Return "Close"
            End If
            Return "Next >"

        End Get
    End Property

#End Region 'Properties

#Region "Commands"

    Public ReadOnly Property NextCommand As System.Windows.Input.ICommand
        Get
            If mNextCommand Is Nothing Then
                mNextCommand = New CommandBase(New Action(Of Object)(AddressOf ExecuteNextCommand), New Predicate(Of Object)(AddressOf CanExecuteNextCommand))
            End If
            Return mNextCommand
        End Get
    End Property

    Protected Overridable Sub ExecuteNextCommand(parameters As Object)
        Dim tipSeriesIndex = mTips.IndexOf(mCurrentTipSeries)
        Dim tipIndex = mCurrentTipSeries.Tips.IndexOf(mCurrentTip)
        ' Example: with 3 tips and tipIndex 2, 3 equals Count, so the code moves to the next
        ' series; in the last series it raises CloseExecuted and leaves the position unchanged.
        If tipIndex + 1 <> mCurrentTipSeries.Tips.Count Then
            Me.CurrentTip = mCurrentTipSeries.Tips(tipIndex + 1)
        Else
            If tipSeriesIndex + 1 <> mTips.Count Then
                Me.CurrentTipSeries = mTips(tipSeriesIndex + 1)
                Me.CurrentTip = mCurrentTipSeries.Tips(0)
            Else
                RaiseEvent CloseExecuted()
            End If
        End If
        Me.NotifyPropertyChanged("NextText")
    End Sub

    ''' <summary>
    ''' Always enabled, because at the end Next closes instead of moving.
    ''' </summary>
    Private Function CanExecuteNextCommand(parameters As Object) As Boolean
        Return True
    End Function

    Public ReadOnly Property BackCommand As System.Windows.Input.ICommand
        Get
            If mBackCommand Is Nothing Then
                mBackCommand = New CommandBase(New Action(Of Object)(AddressOf ExecuteBackCommand), New Predicate(Of Object)(AddressOf CanExecuteBackCommand))
            End If
            Return mBackCommand
        End Get
    End Property

    Protected Overridable Sub ExecuteBackCommand(parameters As Object)
        Dim tipSeriesIndex = mTips.IndexOf(mCurrentTipSeries)
        Dim tipIndex = mCurrentTipSeries.Tips.IndexOf(mCurrentTip)

        If tipIndex <> 0 Then
            Me.CurrentTip = mCurrentTipSeries.Tips(tipIndex - 1)
        Else
            ' Moves to the last tip of the previous series. This relies on CanExecuteBackCommand
            ' disabling the command at the very first tip, where tipSeriesIndex - 1 would be -1.
            Me.CurrentTipSeries = mTips(tipSeriesIndex - 1)
            Me.CurrentTip = mCurrentTipSeries.Tips(mCurrentTipSeries.Tips.Count - 1)
        End If
        Me.NotifyPropertyChanged("NextText")
    End Sub

    Private Function CanExecuteBackCommand(parameters As Object) As Boolean
        ' Back is unavailable only at the first tip of the first series.
        If mTips.IndexOf(mCurrentTipSeries) = 0 AndAlso mCurrentTipSeries.Tips.IndexOf(mCurrentTip) = 0 Then Return False

        Return True
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Removes each active adorner from its own layer, then adds every highlighted control of the
    ''' new tip to its adorned element's layer. If an element has no adorner layer, the resulting
    ''' exception is logged and the remaining adorners are skipped.
    ''' </summary>
    Private Sub OnTipChanged(displayingTip As Tip)

        Try

            Dim parentLayer As AdornerLayer 'Setup parent adorner layer variable
            For Each adorner As Adorner In mActiveAdorners 'Clean up
                parentLayer = AdornerLayer.GetAdornerLayer(adorner)
                parentLayer.Remove(adorner)
            Next
            mActiveAdorners.Clear()

            ' The For Each variable type casts each highlighted item to BoundingBoxAdorner.
            For Each adorner As BoundingBoxAdorner In displayingTip.HighlightedControls 'Add new adorners
                Dim singleAdorner = adorner 'add to list
                mActiveAdorners.Add(singleAdorner)

                parentLayer = AdornerLayer.GetAdornerLayer(singleAdorner.AdornedElement) 'add to screen
                parentLayer.Add(singleAdorner)
            Next
        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    Private Sub OnTipSeriesChanged(displayingTipSeries As TipSeries)
        ' The args are built before cleanup so the same object can carry any replacement back from
        ' the event handlers.
        Dim tipSeriesChangedEventArgs As New TipSeriesChangedEventArgs(displayingTipSeries)
        Try
            Dim parentLayer As AdornerLayer 'Setup parent adorner layer variable
            For Each adorner As Adorner In mActiveAdorners 'Clean up
                parentLayer = AdornerLayer.GetAdornerLayer(adorner)
                parentLayer.Remove(adorner)
            Next
            mActiveAdorners.Clear()
        Catch ex As Exception
            Application.Logger.Error("Error clearing adorners", ex)
        End Try

        RaiseEvent TipSeriesChanged(Me, tipSeriesChangedEventArgs)

        ' If a handler substituted the series, the replacement takes the old series' slot in
        ' mTips. Index-based navigation therefore still finds it.
        If Not (tipSeriesChangedEventArgs.NewTipSeries Is mCurrentTipSeries) Then
            Dim tipSeriesIndex = mTips.IndexOf(displayingTipSeries)
            mTips.RemoveAt(tipSeriesIndex)
            mTips.Insert(tipSeriesIndex, tipSeriesChangedEventArgs.NewTipSeries)
            mCurrentTipSeries = tipSeriesChangedEventArgs.NewTipSeries
        End If
    End Sub

    ''' <summary>
    ''' The base call raises RequestClose first; adorner cleanup and saving DisableTips come after
    ''' it.
    ''' </summary>
    Protected Overrides Sub OnRequestClose(ByVal sender As Object)
        MyBase.OnRequestClose(sender)
        Try
            Dim parentLayer As AdornerLayer 'Setup parent adorner layer variable
            For Each adorner As Adorner In mActiveAdorners 'Clean up
                parentLayer = AdornerLayer.GetAdornerLayer(adorner)
                parentLayer.Remove(adorner)
            Next
            mActiveAdorners.Clear()
        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try

        Common.MyUserSettings.DisableTips = DisableTips

    End Sub

#End Region

End Class

''' <summary>
''' NewTipSeries is writable so event handlers can return a replacement series.
''' </summary>
Public Class TipSeriesChangedEventArgs
    Inherits System.EventArgs

    Property NewTipSeries As TipSeries
    Public Sub New(newTipSeries As TipSeries)
        Me.NewTipSeries = newTipSeries
    End Sub
End Class
End Namespace
