' Adds debounced search to the lab tree. Each change of SearchText to real text restarts a 500 ms
' timer. When the timer fires, it raises SearchExecuted and reloads the tree from the provider
' filtered by the current text. ResetSearch restores the placeholder text and reloads the
' unfiltered tree.
Imports System.Windows.Threading

Namespace ViewModel
Public Class SearchableLabTreeViewModel
    Inherits LabTreeViewModel
    Implements INotifySearchExecuted

    ''' <summary>
    ''' The placeholder "Search Labs" doubles as the no-search state and never starts a search.
    ''' </summary>
    Private mSearchText As String = "Search Labs"
    Private WithEvents mSearchDelay As DispatcherTimer

#Region " Public Interface "

    Public Property SearchText As String
        Get
            Return mSearchText
        End Get
        Set(value As String)
            If mSearchText <> value Then
                mSearchText = value
                SearchTextChanged()
                NotifyPropertyChanged("SearchText")
            End If
        End Set
    End Property

    Public Sub New(header As String, labDataProvider As ILabTreeDataProvider)
        MyBase.New(header, labDataProvider)
    End Sub

#End Region

    Private Sub SearchTextChanged()

        ' Empty text or the placeholder starts no timer, but it does not stop a timer already
        ' running, which then fires with whatever the text is by then.
        If Not String.IsNullOrEmpty(SearchText) AndAlso SearchText <> "Search Labs" Then
            If mSearchDelay Is Nothing Then
                mSearchDelay = New DispatcherTimer()
                mSearchDelay.Interval = System.TimeSpan.FromMilliseconds(500)
            End If
            ' Stopping and then starting restarts the full interval, so typing "o", "os", "ospf"
            ' less than 500 ms apart yields one search for "ospf".
            If mSearchDelay.IsEnabled Then
                mSearchDelay.Stop()
                mSearchDelay.Start()
            Else
                mSearchDelay.Start()
            End If
        End If

    End Sub

    Private Sub mSearchDelay_Tick(sender As Object, e As System.EventArgs) Handles mSearchDelay.Tick
        ' Stopped first so each burst of typing yields exactly one search.
        mSearchDelay.Stop()
        OnSearchExecuted(SearchText)
        SetTreeData(SearchText)
    End Sub

    Public Sub ResetSearch()
        If SearchText <> "Search Labs" Then
            SearchText = "Search Labs"
            ' Stops any pending search so it cannot replace the unfiltered tree loaded next.
            If mSearchDelay IsNot Nothing Then mSearchDelay.Stop()
            SetTreeData()
        End If
    End Sub

    Protected Sub OnSearchExecuted(searchTerms As String)
        If Not String.IsNullOrEmpty(searchTerms) Then
            RaiseEvent SearchExecuted(Me, New SearchExecutedEventArgs With {.Terms = searchTerms})
        End If
    End Sub

    Private Sub SetTreeData(Optional searchTerms As String = "")
        ' Writes the base class's protected field, so LabTreeData then returns the filtered set.
        mTreeData = mLabDataProvider.GetDataSet(searchTerms)
        NotifyPropertyChanged("LabTreeData")
    End Sub

    Public Event SearchExecuted As EventHandler(Of SearchExecutedEventArgs) Implements INotifySearchExecuted.SearchExecuted

End Class
End Namespace
