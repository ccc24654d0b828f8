Imports System.Windows.Documents

''' <summary>
''' One step of the guided tour: a title, a text, and the controls it highlights.
''' </summary>
Public Class Tip

    Public Property Title As String
    Public Property Text As String
    Public Property HighlightedControls As List(Of BoundingBoxAdorner)

    Public Sub New(pTitle As String, pText As String, pHighlightedControl As BoundingBoxAdorner)
        Me.New(pTitle, pText, New List(Of BoundingBoxAdorner) From {pHighlightedControl})
    End Sub

    Public Sub New(pTitle As String, pText As String, pHighlightedControls As List(Of BoundingBoxAdorner))
        Title = pTitle
        Text = pText
        HighlightedControls = pHighlightedControls
    End Sub

End Class

''' <summary>
''' The tips of one component of the window (Home, Labs, Designer, Compiler), shown in order.
''' </summary>
Public Class TipSeries

    Public Property SeriesName As String
    Public Property Tips As List(Of Tip)

    Public Sub New(pSeriesName As String, pTips As List(Of Tip))
        SeriesName = pSeriesName
        Tips = pTips
    End Sub

End Class

''' <summary>
''' Draws a box around a control. The box starts at the control's top left moved by pLeft and
''' pTop and is the control's size grown by pWidth and pHeight.
''' </summary>
Public Class BoundingBoxAdorner
    Inherits Adorner

    Private ReadOnly mLeft, mTop, mWidth, mHeight As Double

    Public Sub New(pAdornedElement As UIElement)
        Me.New(pAdornedElement, 0, 0, 0, 0)
    End Sub

    Public Sub New(pAdornedElement As UIElement, pLeft As Double, pTop As Double, pWidth As Double, pHeight As Double)
        MyBase.New(pAdornedElement)
        mLeft = pLeft
        mTop = pTop
        mWidth = pWidth
        mHeight = pHeight
        IsHitTestVisible = False
    End Sub

    Protected Overrides Sub OnRender(drawingContext As DrawingContext)
        Dim lSize = AdornedElement.RenderSize
        Dim lBox As New Rect(mLeft, mTop, Math.Max(0, lSize.Width + mWidth), Math.Max(0, lSize.Height + mHeight))
        drawingContext.DrawRectangle(Nothing, New Pen(Brushes.Red, 2), lBox)
    End Sub

End Class
