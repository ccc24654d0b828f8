Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Media
Imports NetSim.Grade.Result

''' <summary>
''' Interaction logic for SplitPaneResultsViewer.xaml
''' </summary>
Partial Public Class SplitPaneResultsViewer
    Inherits UserControl
    Implements IRefreshableControl
    Implements INotifyPropertyChanged

#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of SplitPaneResultsViewer based on results and 
    ''' default display setting
    ''' </summary>
    ''' <param name="results">result for the device</param>
    ''' <remarks>Takes NetSim.Grade.Result.File as parameter</remarks>
    Sub New(ByVal results As NetSim.Grade.Result.File)
        ' results must not be Nothing, because FillResults reads its Lines at once.
        Me._Results = results
        Me._DisplaySettings = New DisplayParameters
        'fill the submitted and expected results
        Me.FillResults()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates a new instance of SplitPaneResultsViewer based on results and 
    ''' user selected display settings
    ''' </summary>
    ''' <param name="results">Results for the device</param>
    ''' <param name="displaySettings">Display settings</param>
    ''' <remarks>Takes NetSim.Grade.Result.File and DisplayParameters as parameters</remarks>
    Sub New(ByVal results As NetSim.Grade.Result.File, ByVal displaySettings As DisplayParameters)
        'Handle error on null argument
        If (results Is Nothing) Then
            Throw New ArgumentNullException("results")
        End If
        ' FillResults runs before InitializeComponent so both lists are full when the bindings
        ' first read them; they are plain Lists, so later additions would not appear.
        Me._Results = results
        Me._DisplaySettings = displaySettings
        'Fill the submitted and expected results
        Me.FillResults()

        ' Required when dynamically creating XAML objects
        InitializeComponent()

    End Sub

#End Region

#Region "Fields"
    Private _DisplaySettings As DisplayParameters
    Private _Results As NetSim.Grade.Result.File
    ''' <summary>
    ''' Both lists always have equal length and matching positions, because each line adds
    ''' exactly one item to each, with BlankItem as filler, so rows align across the panes.
    ''' </summary>
    Private _SubmittedItems As IList(Of ParentItemFormat) = New List(Of ParentItemFormat)
    Private _ExpectedItems As IList(Of ParentItemFormat) = New List(Of ParentItemFormat)
#End Region

#Region "DisplaySetting properties"


    ''' <summary>
    ''' Gets the color used to highlight extra results
    ''' </summary>
    ''' <remarks>represents the color used ti highlight extra results</remarks>
    Public ReadOnly Property HighlightExtraColor() As Color
        Get
            ' The XAML templates bind to these two properties, so Refresh only swaps
            ' _DisplaySettings and raises PropertyChanged for them.
            Return Me._DisplaySettings.HighlightExtraColor
        End Get
    End Property

    ''' <summary>
    ''' Gets the color used to highlight missing results
    ''' </summary>
    ''' <remarks>represnets the color used to higlight the missing differences</remarks>
    Public ReadOnly Property HighlightMissingColor() As Color
        Get
            Return Me._DisplaySettings.HighlightMissingColor
        End Get
    End Property
#End Region

#Region "Property for getting submitted and expected items"
    ''' <summary>
    ''' Gets the collection of submitted items
    ''' </summary>
    ''' <remarks>Returns the collection of IEnumerable of ParentItemFormat</remarks>
    Public ReadOnly Property SubmittedItems() As IEnumerable(Of ParentItemFormat)
        Get
            ' The XAML binds to this property by name through ElementName=UserWindow; a rename
            ' breaks the binding without a compile error.
            Return Me._SubmittedItems
        End Get
    End Property

    ''' <summary>
    ''' Gets the collection of expected items
    ''' </summary>
    ''' <remarks>Returns the collection of IEnumerable of ParentItemFormat</remarks>
    Public ReadOnly Property ExpectedItems() As IEnumerable(Of ParentItemFormat)
        Get
            Return Me._ExpectedItems
        End Get
    End Property
#End Region

#Region "Implement IRefreshableControl"

    ''' <summary>
    ''' The routine also initialize and populate all the member properties of split pane view.
    ''' </summary>
    Private Sub FillResults()

        ' A line whose Type matches none of the three branches adds nothing to either pane.
        For Each log As NetSim.Grade.Result.Line In Me._Results.Lines
            If (log.Type = DiffType.Same) Then
                'creates correct item and adds it to both submitted items as well as expected items
                Me._SubmittedItems.Add(New CorrectItem() With {.text = log.Text})
                Me._ExpectedItems.Add(New CorrectItem() With {.text = log.Text})
            ElseIf (log.Type = DiffType.Extra) Then

                'creates extra item and adds in the submitted item and to the expected add blank item 
                Me._SubmittedItems.Add(New ExtraItem() With {.text = log.Text})
                ' The blank filler keeps the expected pane row-for-row with the submitted
                ' pane.
                Me._ExpectedItems.Add(New BlankItem())
            ElseIf (log.Type = DiffType.Missing) Then
                'adds blank item to the submitted items and creates missing item in the expected items
                Me._SubmittedItems.Add(New BlankItem())
                Me._ExpectedItems.Add(New MissingItem() With {.text = log.Text})
            End If
        Next

    End Sub

    ''' <summary>
    ''' Event raised when a property of the control changes. 
    ''' </summary>
    ''' <remarks>Fired when property of UserControl is changed</remarks>
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The names passed here must match the property names exactly, or the bound brushes never
    ''' update.
    ''' </summary>
    Private Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

#Region "Scroll event"
    Private Sub SubmittedPaneScrollViewer_ScrollChanged(ByVal sender As Object, ByVal e As ScrollChangedEventArgs)
        ' Mirroring the offsets keeps both panes on the same rows. The echoed ScrollChanged
        ' from the other pane stops here, because an unchanged offset raises no further event.
        Me.ExpectedPaneScrollViewer.ScrollToVerticalOffset(e.VerticalOffset)
        Me.ExpectedPaneScrollViewer.ScrollToHorizontalOffset(e.HorizontalOffset)
    End Sub

    Private Sub ExpectedPaneScrollViewer_ScrollChanged(ByVal sender As Object, ByVal e As ScrollChangedEventArgs)
        Me.SubmittedPaneScrollViewer.ScrollToVerticalOffset(e.VerticalOffset)
        Me.SubmittedPaneScrollViewer.ScrollToHorizontalOffset(e.HorizontalOffset)
    End Sub
#End Region

#Region "Implement Refresh event"
    ''' <summary>
    ''' IRefreshableControl.Refresh implementation. 
    ''' Updates the UI with the currently selected displaySettings
    ''' </summary>
    ''' <param name="displaySettings">current display settigs</param>
    ''' <remarks>Takes DisplayParameters as parameter</remarks>
    Public Sub Refresh(displaySettings As DisplayParameters) Implements IRefreshableControl.Refresh
        'Update the display settings...
        Me._DisplaySettings = displaySettings

        ' Notify UI that properties may have changed
        NotifyPropertyChanged("HighlightMissingColor")
        ' Only the colors are rebound and the items are not rebuilt, so DisplayMode and the
        ' two highlight switches do not change this view.
        NotifyPropertyChanged("HighlightExtraColor")
    End Sub
#End Region


End Class
