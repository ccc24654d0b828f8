' Keeps the connections between one local device and one remote device and lays them out on the
' canvas. Each manager owns an invisible axis path registered with the topology. The manager on
' the remote device that points back at this one owns the other axis, and this class finds and
' reshapes that axis too. UpdateConnections first fits both axes as diagonals inside their device
' perimeters. It then spreads the visible path links evenly between points on the two axes and
' finally hands the local device to the topology for serial links. Deleting hides elements rather
' than removing them from the list, and records delete commands with the hosting tab's command
' manager.
Imports System.Math
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports Selnero.NetworkDesigner.CommandPattern
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Miscellaneous
Imports Selnero.NetworkDesigner.TopologyManagement
Namespace NetworkDesigner.Connectors

Public Class PathManager
    ''' <summary>
    ''' Holds both Path and SerialLink objects. Readers tell them apart with
    ''' DetermineIfObjectIsAPath or TypeOf. Entries are hidden on delete but stay in the list.
    ''' </summary>
    Private m_ListOfLinksToRemoteDevice As New ArrayList
    Private m_LocalDevice As Device
    Private m_RemoteDevice As Device
    ''' <summary>
    ''' Guide line along which this manager's end of every link is placed. Its geometry is set by
    ''' RecalculateAxes, either here or from the remote device's manager, which treats it as its
    ''' remote axis.
    ''' </summary>
    Private m_LocalAxis As New Path
    Public ReadOnly Property Axis() As Path
        Get
            Return m_LocalAxis
        End Get
    End Property
    ''' <summary>
    ''' Builds a manager with fresh devices and registers no axis with any topology.
    ''' </summary>
    Public Sub New()
        m_LocalDevice = New Device
        m_RemoteDevice = New Device
    End Sub
    Public Sub New(ByRef _LocalDevice As Device, ByRef _RemoteDevice As Device)
        m_LocalDevice = _LocalDevice
        m_RemoteDevice = _RemoteDevice
        ' The transparent stroke keeps the axis invisible, so it only serves as geometry for
        ' placing links.
        m_LocalAxis.Stroke = Brushes.Transparent
        m_LocalAxis.StrokeThickness = 2

        Dim _NewPathId As Integer = ParentTopology.GetNewChildID()
        ' The "path" plus ID form is what GetPathId parses and DeleteLink matches on later.
        m_LocalAxis.Name = "path" & _NewPathId
        ParentTopology.AddChild(_NewPathId, m_LocalAxis)
        ' The command manager is reached through the tab item that hosts the topology's scroll
        ' viewer. The CType throws if that parent is some other type.
        CType(ParentTopology.ParentScrollViewer.Parent, nvTabitem).m_CommandManager.InsertCommand(New Command_AddLink(m_LocalDevice, _RemoteDevice, _NewPathId, Nothing))
    End Sub
    Public ReadOnly Property LocalDevice() As Device
        Get
            Return m_LocalDevice
        End Get
    End Property
    Public ReadOnly Property RemoteDevice() As Device
        Get
            Return m_RemoteDevice
        End Get
    End Property
    ''' <summary>
    ''' Comes from the local device, so every axis registration and command in this class goes
    ''' through the local device's topology.
    ''' </summary>
    Private ReadOnly Property ParentTopology() As Topology
        Get
            Return m_LocalDevice.ParentTopology
        End Get
    End Property
    ''' <summary>
    ''' The two overloads differ only in the argument type; paths and serial links go into the same
    ''' list.
    ''' </summary>
    Public Sub AddLink(ByRef _NewLink As Path)
        m_ListOfLinksToRemoteDevice.Add(_NewLink)
    End Sub
    Public Sub AddLink(ByRef _NewLink As SerialLink)
        m_ListOfLinksToRemoteDevice.Add(_NewLink)
    End Sub
    ''' <summary>
    ''' A path matches when its name is "path" plus the ID, and a serial link matches when its ID
    ''' property equals it. If several entries match, the last one in the list wins; if none match,
    ''' nothing happens. The match is only hidden, Device_Moved is called on the local device, and a
    ''' delete command is recorded.
    ''' </summary>
    Public Sub DeleteLink(ByRef _LinkID As Integer)
        Dim _IndexCount As Integer = 0
        Dim _IndexToRemove As Integer = -1
        For Each _CurrentObject In m_ListOfLinksToRemoteDevice
            If DetermineIfObjectIsAPath(_CurrentObject) Then
                Dim _CurrentPath As Path = _CurrentObject
                If _CurrentPath.Name = "path" & _LinkID Then
                    _IndexToRemove = _IndexCount
                End If
            Else
                Dim _CurrentSerialLink As SerialLink = _CurrentObject
                If _CurrentSerialLink.ID = _LinkID Then
                    _IndexToRemove = _IndexCount
                End If
            End If
            _IndexCount += 1
        Next
        If _IndexToRemove > -1 Then
            Dim _PathToHide As UIElement = m_ListOfLinksToRemoteDevice.Item(_IndexToRemove)
            _PathToHide.Visibility = Windows.Visibility.Hidden
            LocalDevice.Device_Moved()
            ' TryCast gives Nothing for a path, so only a serial link is carried with the command.
            Dim _Command As New Command_DeleteLink(LocalDevice, _LinkID, TryCast(_PathToHide, SerialLink))
            CType(ParentTopology.ParentScrollViewer.Parent, nvTabitem).m_CommandManager.InsertCommand(_Command)
        End If
    End Sub
    ''' <summary>
    ''' Hides every link and then both axes, inserting one delete command per element. Paths are
    ''' identified by the ID parsed from their name, and serial links by passing the object itself
    ''' with an ID of -1. The two axis commands are inserted after all link commands.
    ''' </summary>
    Public Sub DeleteAllPaths()
        Dim _Invoker As Invoker = CType(ParentTopology.ParentScrollViewer.Parent, nvTabitem).m_CommandManager
        For Each _CurrentObject In m_ListOfLinksToRemoteDevice
            If DetermineIfObjectIsAPath(_CurrentObject) Then
                Dim _CurrentPath As Path = _CurrentObject
                _CurrentPath.Visibility = Visibility.Hidden
                Dim _DeleteLinkCommand As New Command_DeleteLink(LocalDevice, GlobalVariables.GetPathId(_CurrentPath.Name), Nothing)
                _Invoker.InsertCommand(_DeleteLinkCommand)
            Else
                Dim _CurrentSerialLink As SerialLink = _CurrentObject
                _CurrentSerialLink.Visibility = Visibility.Hidden
                Dim _DeleteLinkCommand As New Command_DeleteLink(LocalDevice, -1, _CurrentSerialLink)
                _Invoker.InsertCommand(_DeleteLinkCommand)
            End If
        Next
        m_LocalAxis.Visibility = Visibility.Hidden
        ' RemoteAxis belongs to the remote device's manager, so this also hides the other half of
        ' the pair.
        RemoteAxis.Visibility = Visibility.Hidden
        Dim _Command1 As New Command_DeleteLink(LocalDevice, GlobalVariables.GetPathId(m_LocalAxis.Name), Nothing)
        _Invoker.InsertCommand(_Command1)
        Dim _Command2 As New Command_DeleteLink(LocalDevice, GlobalVariables.GetPathId(RemoteAxis.Name), Nothing)
        _Invoker.InsertCommand(_Command2)
    End Sub
    ''' <summary>
    ''' Finds the manager on the remote device whose RemoteDevice is this local device and returns
    ''' its axis. If no such manager exists, the loop ends and the property returns Nothing.
    ''' </summary>
    Private ReadOnly Property RemoteAxis() As Path
        Get
            For Each _CurrentPathManager As PathManager In m_RemoteDevice.ListOfPathManagers
                If _CurrentPathManager.RemoteDevice Is m_LocalDevice Then
                    Return _CurrentPathManager.Axis
                End If
            Next
        End Get
    End Property
    ''' <summary>
    ''' Pass 1 fits the local axis inside the local device and pass 2 fits the remote axis inside
    ''' the remote device. Each axis gets a fresh LineGeometry from endpoint 1 (start) to endpoint 2
    ''' (end).
    ''' </summary>
    Private Sub RecalculateAxes()
        Dim _LocalStartPointForLocalAxis As Point
        Dim _LocalEndPointForLocalAxis As Point
        Dim _LocalDeviceAsAxis As Integer
        For _LocalDeviceAsAxis = 1 To 2
            Dim _EndPoint As Integer
            For _EndPoint = 1 To 2
                Select Case _EndPoint
                    Case 1
                        _LocalStartPointForLocalAxis = ExtendAxis(_LocalDeviceAsAxis, _EndPoint)
                    Case 2
                        _LocalEndPointForLocalAxis = ExtendAxis(_LocalDeviceAsAxis, _EndPoint)
                End Select
            Next
            Dim _NewLine As New LineGeometry
            _NewLine.StartPoint = _LocalStartPointForLocalAxis
            _NewLine.EndPoint = _LocalEndPointForLocalAxis
            GetAxisToOperateOn(_LocalDeviceAsAxis).Data = _NewLine
        Next
    End Sub
    ''' <summary>
    ''' Starts from the generated start or end point for the chosen device. If a coordinate lies
    ''' outside the device perimeter, it moves by one run or rise step (backwards for the start,
    ''' forwards for the end) and is clamped to the perimeter. With a well-formed perimeter the
    ''' clamp puts the value inside, so each loop takes at most one step. An inverted perimeter
    ''' exits with the left or top value, and a zero run or rise leaves that coordinate as
    ''' generated.
    ''' </summary>
    Private Function ExtendAxis(ByVal axisNumber As Integer, ByVal endPoint As Integer) As Point
        ExtendAxis = Nothing
        Dim _CurrentDevice As Device = GetDeviceToOperateOn(axisNumber)
        Dim _SelectionPoint As New Point
        Dim _Run As Double = GetRun()
        Dim _Rise As Double = GetRise()
        Select Case endPoint
            Case 1
                _SelectionPoint = GenerateStartingPointForAxis(axisNumber)
            Case 2
                _SelectionPoint = GenerateEndingPointForAxis(axisNumber)
        End Select
        With _CurrentDevice
            If Not _Run = 0 Then
                Do While Not (_SelectionPoint.X >= .LeftAndTopPerimeterForAxis.X And _SelectionPoint.X <= .RightAndBottomPerimeterForAxis.X)
                    Select Case endPoint
                        Case 1
                            _SelectionPoint.X -= _Run
                        Case 2
                            _SelectionPoint.X += _Run
                    End Select
                    If _SelectionPoint.X < .LeftAndTopPerimeterForAxis.X Then
                        _SelectionPoint.X = .LeftAndTopPerimeterForAxis.X
                    End If
                    If _SelectionPoint.X > .RightAndBottomPerimeterForAxis.X Then
                        _SelectionPoint.X = .RightAndBottomPerimeterForAxis.X
                    End If
                    If .LeftAndTopPerimeterForAxis.X > .RightAndBottomPerimeterForAxis.X Then
                        _SelectionPoint.X = .LeftAndTopPerimeterForAxis.X
                        Exit Do
                    End If
                Loop
            End If
            If Not _Rise = 0 Then
                Do While Not (_SelectionPoint.Y >= .LeftAndTopPerimeterForAxis.Y And _SelectionPoint.Y <= .RightAndBottomPerimeterForAxis.Y)
                    Select Case endPoint
                        Case 1
                            ' GetRise is top minus bottom, which is negative when the top lies
                            ' above the bottom. Abs keeps the start moving up and the end moving
                            ' down.
                            _SelectionPoint.Y -= Abs(_Rise)
                        Case 2
                            _SelectionPoint.Y += Abs(_Rise)
                    End Select
                    If _SelectionPoint.Y < .LeftAndTopPerimeterForAxis.Y Then
                        _SelectionPoint.Y = .LeftAndTopPerimeterForAxis.Y
                    End If
                    If _SelectionPoint.Y > .RightAndBottomPerimeterForAxis.Y Then
                        _SelectionPoint.Y = .RightAndBottomPerimeterForAxis.Y
                    End If
                    If .LeftAndTopPerimeterForAxis.Y > .RightAndBottomPerimeterForAxis.Y Then
                        _SelectionPoint.Y = .LeftAndTopPerimeterForAxis.Y
                        Exit Do
                    End If
                Loop
                ' Y is clamped into the perimeter again after the loop.
                If _SelectionPoint.Y < .LeftAndTopPerimeterForAxis.Y Then
                    _SelectionPoint.Y = .LeftAndTopPerimeterForAxis.Y
                End If
                If _SelectionPoint.Y > .RightAndBottomPerimeterForAxis.Y Then
                    _SelectionPoint.Y = .RightAndBottomPerimeterForAxis.Y
                End If
            End If
        End With
        Return _SelectionPoint
    End Function
    ''' <summary>
    ''' Axis 1 is this manager's axis and axis 2 the remote manager's; any other number gives
    ''' Nothing.
    ''' </summary>
    Private Function GetAxisToOperateOn(ByVal axisNumber As Integer) As Path
        GetAxisToOperateOn = Nothing
        Select Case axisNumber
            Case 1
                GetAxisToOperateOn = m_LocalAxis
            Case 2
                GetAxisToOperateOn = RemoteAxis
        End Select
    End Function
    ''' <summary>
    ''' Uses the same numbering as GetAxisToOperateOn: 1 is the local device, 2 the remote one, and
    ''' anything else gives Nothing.
    ''' </summary>
    Private Function GetDeviceToOperateOn(ByVal deviceNumber As Integer) As Device
        GetDeviceToOperateOn = Nothing
        Select Case deviceNumber
            Case 1
                Return m_LocalDevice
            Case 2
                Return RemoteDevice
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Gives the upper-right end of the axis, inset down from the device's top and left from its
    ''' right edge. The insets come from the remote device's perimeter scaled by the two
    ''' percentages, whichever device is being fitted. Example: top 0, right 100, perimeter 80 by 40
    ''' and percentages 0.25 (width) and 0.5 (height) give (100 - 80*0.5, 0 + 40*0.25) = (60, 10).
    ''' </summary>
    Private Function GenerateEndingPointForAxis(ByVal axisNumber As Integer) As Point
        GenerateEndingPointForAxis = Nothing
        Dim _CurrentDevice As Device = GetDeviceToOperateOn(axisNumber)
        Dim _PointToReturn As New Point
        Dim _BottomRight As Point = _CurrentDevice.RightAndBottomPerimeterForAxis
        Dim _TopLeft As Point = _CurrentDevice.LeftAndTopPerimeterForAxis
        _PointToReturn.Y = _CurrentDevice.LeftAndTopPerimeterForAxis.Y + (PerimeterForLocalDevice.Height * GetPercentageOfLocalDeviceAlongWidthOfCanvas)
        _PointToReturn.X = _CurrentDevice.RightAndBottomPerimeterForAxis.X - (PerimeterForLocalDevice.Width * GetPercentageOfLocalDeviceAlongHeightOfCanvas)
        Return _PointToReturn
    End Function
    ''' <summary>
    ''' Gives the lower-left counterpart of GenerateEndingPointForAxis, inset up from the bottom and
    ''' right from the left edge by the same amounts. The pair forms a diagonal rising to the right
    ''' while each inset is under half the perimeter.
    ''' </summary>
    Private Function GenerateStartingPointForAxis(ByVal axisNumber As Integer) As Point
        GenerateStartingPointForAxis = Nothing
        Dim _CurrentDevice As Device = GetDeviceToOperateOn(axisNumber)
        Dim _PointToReturn As New Point
        Dim _BottomRight As Point = _CurrentDevice.RightAndBottomPerimeterForAxis
        Dim _TopLeft As Point = _CurrentDevice.LeftAndTopPerimeterForAxis
        _PointToReturn.Y = _BottomRight.Y - (PerimeterForLocalDevice.Height * GetPercentageOfLocalDeviceAlongWidthOfCanvas)
        _PointToReturn.X = _TopLeft.X + (PerimeterForLocalDevice.Width * GetPercentageOfLocalDeviceAlongHeightOfCanvas)
        Return _PointToReturn
    End Function
    ''' <summary>
    ''' Returns one hundredth of the remote device's horizontal span after both sides are inset;
    ''' ExtendAxis steps by this amount. Example: left 0 and right 100 with an inset of 10 give (90
    ''' - 10) / 100 = 0.8.
    ''' </summary>
    Private Function GetRun() As Double
        Dim _PerimeterOfDeviceOnCanvas As Size = PerimeterForLocalDevice
        Dim _PercentageAlongHeightOfCanvas As Double = GetPercentageOfLocalDeviceAlongHeightOfCanvas()
        Dim _RemoteDeviceLeft As Double = (RemoteDevice.LeftAndTopPerimeterForAxis.X + (_PerimeterOfDeviceOnCanvas.Width * _PercentageAlongHeightOfCanvas))
        Dim _RemoteDeviceRight As Double = (RemoteDevice.RightAndBottomPerimeterForAxis.X - (_PerimeterOfDeviceOnCanvas.Width * _PercentageAlongHeightOfCanvas))
        Dim _HorizontalLength As Double = _RemoteDeviceRight - _RemoteDeviceLeft
        Return _HorizontalLength / 100
    End Function
    ''' <summary>
    ''' Returns one hundredth of the inset vertical span, measured top minus bottom, so it is
    ''' negative while the top lies above the bottom.
    ''' </summary>
    Private Function GetRise() As Double
        Dim _PercentageAlongWidthOfCanvas As Double = GetPercentageOfLocalDeviceAlongWidthOfCanvas()
        Dim _RemoteDeviceBottom As Double = RemoteDevice.RightAndBottomPerimeterForAxis.Y - (PerimeterForLocalDevice.Height * _PercentageAlongWidthOfCanvas)
        Dim _RemoteDeviceTop As Double = m_RemoteDevice.LeftAndTopPerimeterForAxis.Y + (PerimeterForLocalDevice.Height * _PercentageAlongWidthOfCanvas)
        Dim _VerticalLength As Double = _RemoteDeviceTop - _RemoteDeviceBottom
        Return _VerticalLength / 100
    End Function
    ''' <summary>
    ''' Works out to local XPos / (2 * remote MidpointOnX - local InnerWidth), with an XPos of zero
    ''' or less replaced by 1. Results of 1 or more are capped at 1, including the infinity from a
    ''' zero difference. A negative difference passes through as a negative value. Example: XPos
    ''' 100, MidpointOnX 250 and InnerWidth 100 give 100 / 400 = 0.25.
    ''' </summary>
    Private Function GetPercentageOfLocalDeviceAlongWidthOfCanvas() As Double
        Dim _RemoteDeviceTopLeft As New Point(m_RemoteDevice.MidpointOnX * 2, m_RemoteDevice.MidpointOnYForLines * 2)
        With m_LocalDevice
            Dim _DividingFactor As Double = .XPos
            If _DividingFactor <= 0 Then
                _DividingFactor = 1
            End If
            GetPercentageOfLocalDeviceAlongWidthOfCanvas = 1 / ((_RemoteDeviceTopLeft.X - .InnerWidth) / _DividingFactor)
        End With
        If GetPercentageOfLocalDeviceAlongWidthOfCanvas >= 1 Then
            GetPercentageOfLocalDeviceAlongWidthOfCanvas = 1
        End If
    End Function
    ''' <summary>
    ''' Applies the same rule vertically: YPos over twice the remote MidpointOnYForLines minus the
    ''' local InnerHeight, with the same floor on the divisor and cap at 1.
    ''' </summary>
    Private Function GetPercentageOfLocalDeviceAlongHeightOfCanvas() As Double
        Dim _RemoteDeviceTopLeft As New Point(m_RemoteDevice.MidpointOnX * 2, m_RemoteDevice.MidpointOnYForLines * 2)
        With m_LocalDevice
            Dim _DividingFactor As Double = .YPos
            If _DividingFactor <= 0 Then
                _DividingFactor = 1
            End If
            GetPercentageOfLocalDeviceAlongHeightOfCanvas = 1 / ((_RemoteDeviceTopLeft.Y - .InnerHeight) / _DividingFactor)
        End With
        If GetPercentageOfLocalDeviceAlongHeightOfCanvas >= 1 Then
            GetPercentageOfLocalDeviceAlongHeightOfCanvas = 1
        End If
    End Function
    ''' <summary>
    ''' The size is taken from the remote device's perimeter. Width and height are made positive
    ''' with Abs.
    ''' </summary>
    Private ReadOnly Property PerimeterForLocalDevice() As Size
        Get
            With m_RemoteDevice
                Dim _Width As Double = .RightAndBottomPerimeterForAxis.X - .LeftAndTopPerimeterForAxis.X
                Dim _Height As Double = .RightAndBottomPerimeterForAxis.Y - .LeftAndTopPerimeterForAxis.Y
                Return New Size(Abs(_Width), Abs(_Height))
            End With
        End Get
    End Property
    ''' <summary>
    ''' RecalculateAxes must run first, because UpdateLinks reads both axes' Data as LineGeometry.
    ''' </summary>
    Public Sub UpdateConnections()
        RecalculateAxes()
        UpdateLinks()
    End Sub
    ''' <summary>
    ''' Returns only Path entries whose ID, parsed from the name, is not in the topology's hidden
    ''' set. Serial links are never included, so they do not count toward the spacing in
    ''' UpdateLinks.
    ''' </summary>
    Private Function GetListOfNonHiddenLinks() As ArrayList
        GetListOfNonHiddenLinks = New ArrayList
        For Each _CurrentLink In m_ListOfLinksToRemoteDevice
            Dim _PathId As Integer = 0
            If TypeOf _CurrentLink Is Path Then
                _PathId = GlobalVariables.GetPathId(CType(_CurrentLink, Path).Name)
                If ParentTopology.HiddenLinks.Contains(_PathId) = False Then
                    GetListOfNonHiddenLinks.Add(_CurrentLink)
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Places the k-th visible path (k from 1) at start minus (k-1) times the offset on each axis,
    ''' where the offset is (start - end) / (count - 1). The first link therefore sits at the axis
    ''' start and the last at its end. Example: a remote axis X running from 0 to 30 with four links
    ''' gives an offset of -10 and X values 0, 10, 20 and 30. Each link runs from its remote-axis
    ''' point to its local-axis point.
    ''' </summary>
    Private Sub UpdateLinks()
        Dim _LocalAxis As LineGeometry = m_LocalAxis.Data
        Dim _RemoteAxis As LineGeometry = RemoteAxis.Data
        Dim _VisibleLinksToRemoteDevice As ArrayList = GetListOfNonHiddenLinks()

        Dim _NumberOfPaths As Integer = _VisibleLinksToRemoteDevice.Count

        ' With one link these divide by zero, giving infinity or NaN as doubles. They go unused in
        ' that case, because the single-link branch uses midpoints; with no links the loop never
        ' runs.
        Dim _OffsetForRemote As Double = (_RemoteAxis.StartPoint.X - _RemoteAxis.EndPoint.X) / (_NumberOfPaths - 1)
        Dim _OffsetYForRemote As Double = (_RemoteAxis.StartPoint.Y - _RemoteAxis.EndPoint.Y) / (_NumberOfPaths - 1)
        Dim _OffsetForLocal As Double = (_LocalAxis.StartPoint.X - _LocalAxis.EndPoint.X) / (_NumberOfPaths - 1)
        Dim _OffsetYForLocal As Double = (_LocalAxis.StartPoint.Y - _LocalAxis.EndPoint.Y) / (_NumberOfPaths - 1)

        Dim _LinkMultiplier As Integer = 0

        Dim _FirstRemotePoint As New Point
        Dim _SecondRemotePoint As New Point

        Dim _XPointOnRemoteAxis As Double
        Dim _YPointOnRemoteAxis As Double
        Dim _XPointOnLocalAxis As Double
        Dim _YPointOnLocalAxis As Double

        Dim _Index As Integer = 1
        For Each _VisibleLink In _VisibleLinksToRemoteDevice
            If DetermineIfObjectIsAPath(_VisibleLink) Then
                Dim _CurrentGeometry As LineGeometry = New LineGeometry
                If _NumberOfPaths = 1 Then
                    _XPointOnRemoteAxis = (_RemoteAxis.StartPoint.X + _RemoteAxis.EndPoint.X) / 2
                    _YPointOnRemoteAxis = (_RemoteAxis.StartPoint.Y + _RemoteAxis.EndPoint.Y) / 2
                    _XPointOnLocalAxis = (_LocalAxis.StartPoint.X + _LocalAxis.EndPoint.X) / 2
                    _YPointOnLocalAxis = (_LocalAxis.StartPoint.Y + _LocalAxis.EndPoint.Y) / 2
                    _FirstRemotePoint = New Point(_XPointOnRemoteAxis, _YPointOnRemoteAxis)
                    _SecondRemotePoint = New Point(_XPointOnLocalAxis, _YPointOnLocalAxis)
                Else
                    _LinkMultiplier = _Index - 1
                    _XPointOnRemoteAxis = _RemoteAxis.StartPoint.X - (_LinkMultiplier * _OffsetForRemote)
                    _YPointOnRemoteAxis = _RemoteAxis.StartPoint.Y - (_LinkMultiplier * _OffsetYForRemote)
                    _XPointOnLocalAxis = _LocalAxis.StartPoint.X - (_LinkMultiplier * _OffsetForLocal)
                    _YPointOnLocalAxis = _LocalAxis.StartPoint.Y - (_LinkMultiplier * _OffsetYForLocal)

                    _FirstRemotePoint = New Point(_XPointOnRemoteAxis, _YPointOnRemoteAxis)
                    _SecondRemotePoint = New Point(_XPointOnLocalAxis, _YPointOnLocalAxis)
                End If
                _CurrentGeometry.StartPoint = _FirstRemotePoint
                _CurrentGeometry.EndPoint = _SecondRemotePoint
                CType(_VisibleLink, Path).Data = _CurrentGeometry
            End If
            _Index += 1
        Next
        ' SerialLink.RecalculateLink acts only when it is given one of its own two devices.
        LocalDevice.ParentTopology.RecalculateSerialLink(LocalDevice)
    End Sub
    ''' <summary>
    ''' Compares by type name text rather than by type. Any object whose full type name contains
    ''' "path" in any letter case counts, for example System.Windows.Shapes.Path.
    ''' </summary>
    Public Function DetermineIfObjectIsAPath(ByVal _Object As Object) As Boolean
        If _Object.GetType().ToString().ToLower().Contains("path") Then
            Return True
        End If
        Return False
    End Function
End Class
End Namespace
