' Draws a yellow lightning-bolt marker for a serial link, sized and turned to fit between two
' given paths. The constructor stores the two paths and two devices, takes an ID by registering
' with the first device's topology, and adds an inner canvas that holds the bolt. When
' RecalculateLink is called with either device, the outer element moves to the bounding box of
' both paths' line geometry. The inner canvas is then sized from the paths, redrawn, rotated to
' the first path's angle and pinned to a chosen corner of that box.
Imports System.Math
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Properties
Imports Selnero.NetworkDesigner.TopologyManagement
Namespace NetworkDesigner.Connectors

Public Class SerialLink
    Inherits Link

    Private m_ID As Integer
    Public ReadOnly Property ID() As Integer
        Get
            Return m_ID
        End Get
    End Property
    Private m_FirstPath As New Path
    Private m_SecondPath As New Path
    Private m_FirstDevice As New Device
    Private m_SecondDevice As New Device
    ''' <summary>
    ''' Inner canvas that carries the bolt and the rotation; no transform is set on the outer
    ''' element here.
    ''' </summary>
    Private m_RotatingCanvas As New Canvas
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Takes items 0 and 1 of each list in order, so each list needs at least two entries. The ID
    ''' is whatever the first device's topology returns from AddChild.
    ''' </summary>
    Public Sub New(ByVal _RelatedConnectorData As TwoPointConnectorData, ByVal _ListOfPaths As ArrayList, ByVal _ListOfDevices As ArrayList)
        Me.Background = Brushes.Transparent
        m_FirstPath = _ListOfPaths(0)
        m_SecondPath = _ListOfPaths(1)
        m_FirstDevice = _ListOfDevices(0)
        m_SecondDevice = _ListOfDevices(1)
        m_ID = m_FirstDevice.ParentTopology.AddChild(Me)

        Me.Children.Add(m_RotatingCanvas)
        m_RotatingCanvas.Background = Brushes.Transparent
        ' Placeholder size and position, replaced on the first recalculation.
        m_RotatingCanvas.Width = 75
        m_RotatingCanvas.Height = 50
        Canvas.SetLeft(m_RotatingCanvas, 100)
        Canvas.SetTop(m_RotatingCanvas, 100)
    End Sub
    ''' <summary>
    ''' Ignores any device other than its own two.
    ''' </summary>
    Public Sub RecalculateLink(ByVal _SelectedDevice As Device)
        If m_FirstDevice Is _SelectedDevice Or m_SecondDevice Is _SelectedDevice Then
            RepositionAndResizeBothCanvases()
        End If
    End Sub
    ''' <summary>
    ''' Both paths' Data must be LineGeometry. The outer box spans the minimum and maximum
    ''' coordinates of all four endpoints. The inner canvas is as long as the first path and as tall
    ''' as the distance between the two start points.
    ''' </summary>
    Private Sub RepositionAndResizeBothCanvases()
        Dim _FirstAxis As LineGeometry = m_FirstPath.Data
        Dim _SecondAxis As LineGeometry = m_SecondPath.Data
        Dim _LeftmostX As Double = Min(_FirstAxis.StartPoint.X, _FirstAxis.EndPoint.X)
        _LeftmostX = Min(_LeftmostX, _SecondAxis.StartPoint.X)
        _LeftmostX = Min(_LeftmostX, _SecondAxis.EndPoint.X)
        Dim _TopmostY As Double = Min(_FirstAxis.StartPoint.Y, _FirstAxis.EndPoint.Y)
        _TopmostY = Min(_TopmostY, _SecondAxis.StartPoint.Y)
        _TopmostY = Min(_TopmostY, _SecondAxis.EndPoint.Y)
        Dim _RightmostX As Double = Max(_FirstAxis.StartPoint.X, _FirstAxis.EndPoint.X)
        _RightmostX = Max(_RightmostX, _SecondAxis.StartPoint.X)
        _RightmostX = Max(_RightmostX, _SecondAxis.EndPoint.X)
        Dim _BottommostY As Double = Max(_FirstAxis.StartPoint.Y, _FirstAxis.EndPoint.Y)
        _BottommostY = Max(_BottommostY, _SecondAxis.StartPoint.Y)
        _BottommostY = Max(_BottommostY, _SecondAxis.EndPoint.Y)
        Me.Width = GetDistanceBetweenTwoPoints(New Point(_LeftmostX, _TopmostY), New Point(_RightmostX, _TopmostY))
        Me.Height = GetDistanceBetweenTwoPoints(New Point(_LeftmostX, _TopmostY), New Point(_LeftmostX, _BottommostY))
        Canvas.SetLeft(Me, _LeftmostX)
        Canvas.SetTop(Me, _TopmostY)
        m_RotatingCanvas.Width = GetDistanceBetweenTwoPoints(_FirstAxis.StartPoint, _FirstAxis.EndPoint)
        m_RotatingCanvas.Height = GetDistanceBetweenTwoPoints(_FirstAxis.StartPoint, _SecondAxis.StartPoint)
        ' DrawLightningBolt resets the rotation to 0, so the real rotation has to be applied after
        ' it.
        DrawLightningBolt()
        Dim _RotationTransform As New RotateTransform
        Dim _Angle As Double
        ' The angle is always measured from the left endpoint to the right one, which keeps it
        ' between -90 and 90 degrees. A vertical first path matches neither branch and is set to
        ' 90. Example: endpoints (0,10) and (10,0) give Atan2(-10, 10) = -45.
        If _FirstAxis.StartPoint.X < _FirstAxis.EndPoint.X Then
            _Angle = GetAngleBetweenTwoPoints(_FirstAxis.StartPoint, _FirstAxis.EndPoint)
        End If
        If _FirstAxis.StartPoint.X > _FirstAxis.EndPoint.X Then
            _Angle = GetAngleBetweenTwoPoints(_FirstAxis.EndPoint, _FirstAxis.StartPoint)
        End If
        If _Angle = 0 And _FirstAxis.StartPoint.X = _FirstAxis.EndPoint.X Then
            _Angle = 90
        End If
        _RotationTransform.Angle = _Angle
        m_RotatingCanvas.RenderTransform = _RotationTransform

        Dim _ArrayListForPointsAtHighestY As New ArrayList
        If _FirstAxis.StartPoint.Y = _TopmostY Then
            _ArrayListForPointsAtHighestY.Add(_FirstAxis.StartPoint)
        End If
        If _FirstAxis.EndPoint.Y = _TopmostY Then
            _ArrayListForPointsAtHighestY.Add(_FirstAxis.EndPoint)
        End If
        If _SecondAxis.StartPoint.Y = _TopmostY Then
            _ArrayListForPointsAtHighestY.Add(_SecondAxis.StartPoint)
        End If
        If _SecondAxis.EndPoint.Y = _TopmostY Then
            _ArrayListForPointsAtHighestY.Add(_SecondAxis.EndPoint)
        End If

        Dim _ArrayListForPointsAtFarthestLeft As New ArrayList
        If _FirstAxis.StartPoint.X = _LeftmostX Then
            _ArrayListForPointsAtFarthestLeft.Add(_FirstAxis.StartPoint)
        End If
        If _FirstAxis.EndPoint.X = _LeftmostX Then
            _ArrayListForPointsAtFarthestLeft.Add(_FirstAxis.EndPoint)
        End If
        If _SecondAxis.StartPoint.X = _LeftmostX Then
            _ArrayListForPointsAtFarthestLeft.Add(_SecondAxis.StartPoint)
        End If
        If _SecondAxis.EndPoint.X = _LeftmostX Then
            _ArrayListForPointsAtFarthestLeft.Add(_SecondAxis.EndPoint)
        End If

        ' Chooses the corner the rotated canvas is pinned to. With several points on the top edge,
        ' the last one that is also leftmost wins, or (0,0) stays if none is. With one top point,
        ' a negative angle takes the first leftmost point, a positive angle takes the top point,
        ' and zero leaves (0,0). A result equal to the second path's start is replaced by the
        ' first path's start.
        Dim _VertexAtHighestY As New Point
        If _ArrayListForPointsAtHighestY.Count > 1 Then
            For Each _CurrentPoint As Point In _ArrayListForPointsAtHighestY
                If _ArrayListForPointsAtFarthestLeft.Contains(_CurrentPoint) Then
                    _VertexAtHighestY = _CurrentPoint
                End If
            Next
        ElseIf _ArrayListForPointsAtHighestY.Count = 1 Then
            Select Case Sign(_Angle)
                Case -1
                    _VertexAtHighestY = _ArrayListForPointsAtFarthestLeft(0)
                Case 1
                    _VertexAtHighestY = _ArrayListForPointsAtHighestY(0)
                Case 0
                    'Do nothing
            End Select
        End If
        If _VertexAtHighestY.X = _SecondAxis.StartPoint.X And _VertexAtHighestY.Y = _SecondAxis.StartPoint.Y Then
            _VertexAtHighestY = _FirstAxis.StartPoint
        End If
        ' Offsets are relative to the outer element and floored at 0. _TargetTop holds the
        ' horizontal offset and goes to SetLeft; _TargetLeft holds the vertical one and goes to
        ' SetTop.
        Dim _TargetTop As Double = _VertexAtHighestY.X - Canvas.GetLeft(Me)
        If _TargetTop < 0 Then _TargetTop = 0
        Dim _TargetLeft As Double = _VertexAtHighestY.Y - Canvas.GetTop(Me)
        If _TargetLeft < 0 Then _TargetLeft = 0
        Canvas.SetLeft(m_RotatingCanvas, _TargetTop)
        Canvas.SetTop(m_RotatingCanvas, _TargetLeft)
    End Sub
    ''' <summary>
    ''' Replaces the canvas contents with one closed seven-point polygon spanning its width and
    ''' height. It runs from the left middle to just right of center on the top edge, an inner
    ''' notch, the right middle, just left of center on the bottom edge, another notch, and back.
    ''' Example: 100 by 50 gives (0,25), (60,0), (52.5,30), (100,25), (40,50), (47.5,20), (0,25).
    ''' </summary>
    Private Sub DrawLightningBolt()
        m_RotatingCanvas.Children.Clear()

        Dim _RotationTransform As New RotateTransform
        _RotationTransform.Angle = 0
        m_RotatingCanvas.RenderTransform = _RotationTransform

        Dim _Lightning As New Polygon
        Dim _BaseX As Integer = 0
        Dim _BaseY As Integer = 0
        Dim _CenterX As Double = m_RotatingCanvas.Width / 2
        Dim _CenterY As Double = m_RotatingCanvas.Height / 2
        Dim _ExtendX As Double = _BaseX + m_RotatingCanvas.Width
        Dim _ExtendY As Double = _BaseY + m_RotatingCanvas.Height
        Dim _BoltVariatorX As Double = m_RotatingCanvas.Width / 2 * 0.2
        Dim _BoltVariatorY2 As Double = m_RotatingCanvas.Width / 2 * 0.05
        Dim _BoltVariatorY As Double = m_RotatingCanvas.Height / 2 * 0.2
        With _Lightning.Points
            .Add(New Point(_BaseX, _CenterY))
            .Add(New Point(_CenterX + _BoltVariatorX, _BaseY))
            .Add(New Point(_CenterX + _BoltVariatorY2, _CenterY + _BoltVariatorY))

            .Add(New Point(_ExtendX, _CenterY))

            .Add(New Point(_CenterX - _BoltVariatorX, _ExtendY))
            .Add(New Point(_CenterX - _BoltVariatorY2, _CenterY - _BoltVariatorY))
            .Add(New Point(_BaseX, _CenterY))
        End With
        With _Lightning
            .Stroke = Brushes.Yellow
            .StrokeThickness = 1
            .Fill = Brushes.Yellow
        End With
        m_RotatingCanvas.Children.Add(_Lightning)
    End Sub
    ''' <summary>
    ''' Returns degrees from the x-axis. Because the y-axis points down, positive values turn
    ''' clockwise, as RotateTransform does.
    ''' </summary>
    Private Function GetAngleBetweenTwoPoints(ByVal _StartingPoint As Point, ByVal _EndingPoint As Point) As Double
        GetAngleBetweenTwoPoints = Atan2(_EndingPoint.Y - _StartingPoint.Y, _EndingPoint.X - _StartingPoint.X) * 180 / PI
    End Function
    ''' <summary>
    ''' Euclidean distance, used both for straight horizontal or vertical spans and for path
    ''' lengths.
    ''' </summary>
    Private Function GetDistanceBetweenTwoPoints(ByVal _StartingPoint As Point, ByVal _EndingPoint As Point) As Double
        Dim _XDiff As Double = (_EndingPoint.X - _StartingPoint.X) ^ 2
        Dim _YDiff As Double = (_EndingPoint.Y - _StartingPoint.Y) ^ 2
        GetDistanceBetweenTwoPoints = Sqrt(_XDiff + _YDiff)
    End Function
End Class
End Namespace
