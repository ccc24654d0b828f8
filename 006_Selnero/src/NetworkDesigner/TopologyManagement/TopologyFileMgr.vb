' Converts a network topology between an INI-style text format, made of bracketed section headers
' and name=value lines, and in-memory forms. Reading from disk, from bytes or from a list of lines
' all ends in ReadTopologyFromList. That method rebuilds m_EntireTopology as a list of sections,
' which GetAValueFromTheTopology then searches by section and attribute name. Writing goes the
' other way: WriteTopologyToList builds every output line from a Topology, and the string, byte
' and disk writers only serialise that list. While devices are written, each device caption is
' paired with its generated section name, so that connector sections can refer to devices by those
' names.
Imports System.IO
Imports Selnero.NetworkDesigner.Interfaces
Imports Selnero.NetworkDesigner.Devices
Imports Selnero.NetworkDesigner.Connectors
Imports System.Text

Namespace NetworkDesigner.TopologyManagement
    Public Class TopologyFileMgr

#Region "Private Variables"

        ''' <summary>
        ''' Cleared at the start of every read and filled by ReadTopologyFromList. Each element is
        ''' an ArrayList whose item 0 is the section name and whose later items are two-element
        ''' [name, value] ArrayLists.
        ''' </summary>
        Private m_EntireTopology As New ArrayList
        ''' <summary>
        ''' Only ReadTopologyFromDisk opens this reader; ReadTopologyFromList closes it again if it
        ''' is set.
        ''' </summary>
        Private m_Reader As StreamReader
        Private m_Writer As StreamWriter
        ''' <summary>
        ''' Set only by ReadTopologyFromDisk, so FileName reflects the last file read rather than
        ''' the last file written.
        ''' </summary>
        Private m_FilePath As String

#End Region

#Region "Constructor"

        Public Sub New()
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Splits a line at its first "=" into [name, value], with all spaces removed from both,
        ''' e.g. "Devicename = My PC" gives ["Devicename", "MyPC"]. A line without "=" makes InStr
        ''' return 0, and Substring(0, -1) then throws ArgumentOutOfRangeException.
        ''' </summary>
        Private Function DissectLine(ByVal _Line As String) As ArrayList
            Dim l_AttName, l_AttValue As String
            Dim l_ThisAttributeAndValueList As New ArrayList

            Dim l_index As Integer = InStr(_Line, "=")
            l_AttName = _Line.Substring(0, l_index - 1)
            ' InStr is 1-based, so l_index is the count of characters up to and including "=". For
            ' "a=b=c", l_index is 2 and Substring(2, 3) gives "b=c", so later "=" signs stay in
            ' the value.
            l_AttValue = _Line.Substring(l_index, Len(_Line) - l_index)
            'Remove white spaces
            l_ThisAttributeAndValueList.Add(RemoveAllSpacesFromThisString(l_AttName))
            l_ThisAttributeAndValueList.Add(RemoveAllSpacesFromThisString(l_AttValue))
            Return l_ThisAttributeAndValueList
        End Function

        ''' <summary>
        ''' Only ordinary spaces are removed; tabs and other whitespace are kept.
        ''' </summary>
        Private Function RemoveAllSpacesFromThisString(ByVal _SampleString As String) As String
            'Remove white spaces
            Return _SampleString.Replace(" ", Nothing)
        End Function

        ''' <summary>
        ''' Removes every bracket wherever it appears, so "[Router1]" becomes "Router1".
        ''' </summary>
        Private Function RemoveBracketsFromThisString(ByVal _SampleString As String) As String
            _SampleString = _SampleString.Replace("[", Nothing)
            _SampleString = _SampleString.Replace("]", Nothing)
            Return _SampleString
        End Function

        ''' <summary>
        ''' Worked cases: for "[Router1]", "]" is at 9 and there is no "=", so the result is True.
        ''' For "Model=a]b", "=" is at 6 and "]" at 8, so the result is False. A line with "[" but
        ''' no "]" is never a header.
        ''' </summary>
        Private Function IsThisLineTheBeginningOfANewSection(ByVal _Line As String) As Boolean
            Dim l_YesOrNo As Boolean
            ' A line containing "]" counts as a section header unless an "=" comes before the
            ' "]", as in an attribute line whose value contains "]".
            Dim intIndex As Integer = InStr(_Line, "]")
            Dim l_EqIndex As Integer = InStr(_Line, "=")
            If l_EqIndex > 0 AndAlso l_EqIndex < intIndex Then intIndex = 0
            Select Case intIndex
                Case Is > 0
                    Return True
                Case 0
                    Return False
            End Select
            Return l_YesOrNo
        End Function

#End Region

#Region "Get A Value From The Topology"
        ''' <summary>
        ''' Sections are scanned in stored order, and both name comparisons ignore case. The value
        ''' of the first matching attribute in the first section that has it is returned. A matching
        ''' section without the attribute lets the search go on to later sections with the same
        ''' name. If nothing matches, the Integer -1 is converted to the String "-1". Sections with
        ''' Count 0 are skipped, which covers the single empty section that ReadTopologyFromList
        ''' stores for empty input.
        ''' </summary>
        Public Function GetAValueFromTheTopology(ByVal _SectionName As String, ByVal _AttributeName As String) As String
            For Each l_sectionList As ArrayList In m_EntireTopology
                If l_sectionList.Count > 0 Then
                    Dim l_SectionName As String = l_sectionList.Item(0)
                    If l_SectionName.ToLower = _SectionName.ToLower Then 'Check if you are the right section
                        For l_index As Integer = 1 To l_sectionList.Count - 1
                            Dim l_ThisAttributeAndValueList As ArrayList = l_sectionList.Item(l_index)
                            'first item will be attribute name
                            Dim l_ThisAttributeName As String = l_ThisAttributeAndValueList.Item(0)
                            If l_ThisAttributeName.ToLower = _AttributeName.ToLower Then 'Check if you are the right attribute
                                Return l_ThisAttributeAndValueList.Item(1)  'Return the associated value
                            End If
                        Next
                    End If
                End If
            Next
            Return -1   'return a default value
        End Function
#End Region

#Region "File Name"
        ReadOnly Property FileName() As String
            Get
                ' Returns only the name and extension. m_FilePath is Nothing until the first
                ' ReadTopologyFromDisk.
                Return Path.GetFileName(m_FilePath)
            End Get
        End Property
#End Region

#Region "Read & Write"

#Region "Read From Bytes"

        ''' <summary>
        ''' Splits the text on CR only, then strips any leftover CR and LF from each piece, so CRLF
        ''' and CR-only endings give the same lines. A trailing line ending leaves a final empty
        ''' string, which the list reader skips. Text that uses only LF is not split, and removing
        ''' its LF characters joins it into one line.
        ''' </summary>
        Public Sub ReadTopologyFromByte(ByVal pBytes() As Byte)
            Dim ltmpString As String
            ' Bytes are decoded as UTF-8, matching the encoding used by WriteTopologyToBytes.
            Dim temp As String = Encoding.UTF8.GetString(pBytes)
            Dim lstFileContents As New List(Of String)
            Dim substring As String
            ' Char.Parse turns the one-character vbCr string into the Char that Split needs.
            Dim delimiters() As Char = New Char() {Char.Parse(vbCr)}
            Dim arr As String() = temp.Split(delimiters)
            For Each substring In arr
                ltmpString = Replace(substring, Chr(13), "")
                ltmpString = Replace(ltmpString, Chr(10), "")
                lstFileContents.Add(ltmpString)
            Next
            ReadTopologyFromList(lstFileContents)
        End Sub

#End Region

#Region "Read From List"

        ''' <summary>
        ''' Builds sections in one pass. The first header starts the pending section without storing
        ''' anything. Each later header stores the pending section and starts a new one named by
        ''' that header. Other lines become [name, value] pairs in the pending section. Attribute
        ''' lines that come before the first header go into the first list ahead of any name, so
        ''' that list's item 0 would not be a section name.
        ''' </summary>
        Public Sub ReadTopologyFromList(ByVal pData As List(Of String))
            'This method reads a topology from a list of strings
            'and adds the data there in to the EntireTopology ArrayList

            Dim l_ThisLine As String
            m_EntireTopology.Clear()
            Dim l_ThisSectionList As New ArrayList
            Dim l_WasASectionBeginning, l_ThisIsTheFirstTime As Boolean
            l_ThisIsTheFirstTime = True
            l_WasASectionBeginning = True
            For Each temp As String In pData

                l_ThisLine = temp
                'Check if the line in question is a section beginning. If it is , check for the previous section too.
                l_WasASectionBeginning = IsThisLineTheBeginningOfANewSection(l_ThisLine)

                If l_WasASectionBeginning = False Then
                    ' Because AndAlso short-circuits, Asc never sees an empty line. Nothing, empty
                    ' lines and lines starting with a space or a NUL character are skipped, which
                    ' is how the blank separator lines written by WriteTopologyToList are ignored.
                    If Not l_ThisLine Is Nothing And Not Len(l_ThisLine) = Nothing AndAlso (Not Asc(l_ThisLine) = Asc(" ") And Not String.IsNullOrEmpty(l_ThisLine) And Not Asc(l_ThisLine) = Nothing) Then
                        l_ThisSectionList.Add(DissectLine(l_ThisLine))
                    End If
                Else
                    If l_WasASectionBeginning = True Then
                        'Is there a section before this. If not,then.....
                        If l_ThisIsTheFirstTime Then
                            ' Spaces are removed from this first header only; headers handled in
                            ' the Else branch keep their spaces and only lose their brackets.
                            l_ThisLine = RemoveAllSpacesFromThisString(l_ThisLine)
                            l_ThisSectionList.Add(RemoveBracketsFromThisString(l_ThisLine))
                            l_ThisIsTheFirstTime = False
                        Else
                            'Add the section list to the container
                            m_EntireTopology.Add(l_ThisSectionList)
                            'Create a new ArrayList for the new section
                            l_ThisSectionList = New ArrayList
                            'Add identifier to that arrayList
                            l_ThisSectionList.Add(RemoveBracketsFromThisString(l_ThisLine))
                        End If
                    End If
                End If
            Next

            ' After a disk read, m_Reader is already closed here, and calling Close again on a
            ' StreamReader is permitted. m_Reader is not reset to Nothing.
            If Not m_Reader Is Nothing Then
                m_Reader.Close()
            End If
            ' The last section has no following header to store it, so it is added here. With no
            ' header at all, one list is still added, either empty or holding only attribute
            ' pairs.
            m_EntireTopology.Add(l_ThisSectionList)
        End Sub
#End Region

#Region "Read From Disk"
        ''' <summary>
        ''' m_FilePath is updated before the file is opened, so it changes even if the open fails.
        ''' All lines are read into memory and the file is closed before parsing starts. ReadLine
        ''' has already stripped the line endings.
        ''' </summary>
        Public Sub ReadTopologyFromDisk(ByVal _FilePath As String)
            'This method reads a topology from a file
            'and adds the data there in to the EntireTopology ArrayList
            m_FilePath = _FilePath
            m_Reader = File.OpenText(_FilePath)
            m_EntireTopology.Clear()
            Dim l_ThisLine As String
            Dim lstFileContents As New List(Of String)
            ' Peek returns -1 only at the end of the stream, so every line, including empty ones,
            ' is collected.
            While m_Reader.Peek <> -1
                l_ThisLine = m_Reader.ReadLine
                lstFileContents.Add(l_ThisLine)
            End While
            If Not m_Reader Is Nothing Then
                m_Reader.Close()
            End If
            ReadTopologyFromList(lstFileContents)
        End Sub

#End Region

#Region "Write To String"

        ''' <summary>
        ''' When the value is Nothing, the key is left out entirely, while an empty string still
        ''' writes "Key=". The list is changed in place, and callers ignore the returned reference.
        ''' </summary>
        Private Function WriteIfValueIsValid(ByVal _Content As List(Of String), ByVal _Section As String, ByVal _Value As String) As List(Of String)
            If Not _Value Is Nothing Then
                _Content.Add(_Section + _Value)
            End If
            Return _Content
        End Function

        ''' <summary>
        ''' Appends vbNewLine after every line, including the last. If building the list throws, the
        ''' exception goes to Application.HandleException and an empty string is returned, because
        ''' _Contents is only iterated after it is assigned.
        ''' </summary>
        Public Function WriteTopologyToString(ByRef _Topology As Topology) As String
            Dim _Contents As List(Of String)
            Dim l_string As String = ""
            Try
                _Contents = WriteTopologyToList(_Topology)

                For Each line As String In _Contents
                    l_string = l_string & line & vbNewLine
                Next
            Catch ex As Exception
                Application.HandleException(Me, ex)
            End Try

            Return l_string

        End Function
#End Region

#Region "Write To Bytes"
        ''' <summary>
        ''' A StreamWriter built on a stream without an encoding writes UTF-8 without a byte order
        ''' mark, which is the encoding ReadTopologyFromByte decodes. WriteLine ends each line with
        ''' Environment.NewLine, whose CR is the split point when the bytes are read back.
        ''' </summary>
        Public Function WriteTopologyToBytes(ByRef _Topology As Topology) As Byte()
            'Copy strings into memory stream
            Dim _Contents As List(Of String)
            Dim l_out As New MemoryStream()
            Dim l_bytes() As Byte
            Dim w As StreamWriter = New StreamWriter(l_out)
            Try
                _Contents = WriteTopologyToList(_Topology)
                For Each line As String In _Contents
                    w.WriteLine(line)
                Next
            Catch ex As Exception
                Application.HandleException(Me, ex)
            End Try
            ' Closing the writer flushes its buffered text into the MemoryStream first; taking the
            ' bytes before this could lose the tail. ToArray still works after the stream is
            ' closed.
            w.Close()
            l_bytes = l_out.ToArray()
            l_out.Close()
            Return l_bytes
        End Function
#End Region

#Region "Write To Disk"
        ''' <summary>
        ''' The parameter hides the m_FilePath field, so the field and FileName are left unchanged.
        ''' File.CreateText replaces any existing file.
        ''' </summary>
        Public Sub WriteTopologyToDisk(ByVal m_FilePath As String, ByRef _Topology As Topology)
            Dim _Contents As List(Of String)
            'This method writes a topology to a file
            Dim l_Writer1 As StreamWriter = File.CreateText(m_FilePath)
            _Contents = WriteTopologyToList(_Topology)

            For Each line As String In _Contents
                l_Writer1.WriteLine(line)
            Next
            l_Writer1.Close()

        End Sub
#End Region

#Region "Write To List"
        ''' <summary>
        ''' Produces a General section of counts, then one section per router, switch and PC, then
        ''' one section per connector. Every section ends with an empty line. Device sections must
        ''' come first, because connector lines look up the section names recorded for devices in
        ''' l_ListOfAllNameIdPairs.
        ''' </summary>
        Public Function WriteTopologyToList(ByRef _Topology As Topology) As List(Of String)
            Dim l_ThisDeviceID As String = ""
            Dim l_ListOfAllNameIdPairs As New ArrayList

            Dim _listOfOutputStuff As New List(Of String)

            With _Topology

                'Add sections
                _listOfOutputStuff.Add("[General]")
                _listOfOutputStuff.Add("NumberOfRouters=" & .NumberOfRouters)
                _listOfOutputStuff.Add("NumberOfSwitches=" & .NumberOfSwitches)
                _listOfOutputStuff.Add("NumberOfPCs=" & .NumberOfPCs)
                _listOfOutputStuff.Add("NumberOfConnectors=" & .NumberOfConnectors)
                _listOfOutputStuff.Add("Version=8.0")
                _listOfOutputStuff.Add("")

            End With

            ' List all the devices
            Dim l_DevTypeCount As Integer = 1
            Dim l_RouterCount As Integer = 0
            Dim l_SwitchCounter As Integer = 0
            Dim l_PCcount As Integer = 0
            Dim l_SectionName As String = ""

            ' ShownDevices is walked three times, once each for routers, switches and PCs. Each type
            ' is therefore grouped together and numbered separately. For example, Children
            ' [Switch, Router, Router] gives Router1, Router2, Switch1.
            Do
                For Each l_Device As Object In _Topology.ShownDevices

                    ' Each Case below overwrites this cast with a cast to the type for the current
                    ' pass. After the Select, l_Dev is non-Nothing only for the device type being
                    ' written in this pass; any other object is skipped until its own pass.
                    Dim l_Dev As Device = TryCast(l_Device, Selnero.NetworkDesigner.Devices.Device)

                    Select Case l_DevTypeCount
                        Case 1
                            l_Dev = TryCast(l_Device, Selnero.NetworkDesigner.Devices.Router)
                            If Not l_Dev Is Nothing Then
                                l_RouterCount = l_RouterCount + 1
                                ' The section name is the enum member name plus a per-type
                                ' counter, so the third router becomes "Router3". Counters never
                                ' reset, so names are unique within each type.
                                l_SectionName = [Enum].GetName(GetType(DeviceTypes), DeviceTypes.Router) & CStr(l_RouterCount)
                            End If
                        Case 2
                            l_Dev = TryCast(l_Device, Selnero.NetworkDesigner.Devices.Switch)
                            If Not l_Dev Is Nothing Then
                                l_SwitchCounter = l_SwitchCounter + 1
                                l_SectionName = [Enum].GetName(GetType(DeviceTypes), DeviceTypes.Switch) & CStr(l_SwitchCounter)
                            End If

                        Case 3
                            l_Dev = TryCast(l_Device, Selnero.NetworkDesigner.Devices.PC)
                            If Not l_Dev Is Nothing Then
                                l_PCcount = l_PCcount + 1
                                l_SectionName = [Enum].GetName(GetType(DeviceTypes), DeviceTypes.PC) & CStr(l_PCcount)
                            End If

                    End Select

                    If Not l_Dev Is Nothing Then
                        With l_Dev
                            _listOfOutputStuff.Add("[" & l_SectionName & "]")
                            ' Pass 3 is the PC pass, so PCs get a Name= line and routers and
                            ' switches get Hostname=. Both hold the generated section name, not
                            ' the caption.
                            If l_DevTypeCount = 3 Then
                                'If this is a PC device add the section name as the name value
                                _listOfOutputStuff.Add("Name=" & l_SectionName)
                            Else
                                _listOfOutputStuff.Add("Hostname=" & l_SectionName)
                            End If
                            _listOfOutputStuff.Add("Devicename=" & .Caption)
                            ' The caption is kept so that it can be paired with the section name
                            ' for connector lookups.
                            l_ThisDeviceID = .Caption
                            _listOfOutputStuff.Add("DeviceGuid=" & .DeviceGuid.ToString)
                            _listOfOutputStuff.Add("Model=" & .Model)
                            _listOfOutputStuff.Add("xpos=" & .XPos)
                            _listOfOutputStuff.Add("ypos=" & .YPos)

                            ' This choice rests on DeviceType.ToString matching an enum member
                            ' name, not on the pass that picked the object.
                            If .DeviceType.ToString = [Enum].GetName(GetType(DeviceTypes), DeviceTypes.PC) Then
                                WriteIfValueIsValid(_listOfOutputStuff, "Ethernet=", .Ethernet)
                                WriteIfValueIsValid(_listOfOutputStuff, "Console=", .Console)
                                Dim l_CurrentPC As PC = TryCast(l_Dev, PC)
                                ' Boolean.ToString gives "True" or "False" and is never Nothing,
                                ' so these four keys are always written for a PC.
                                WriteIfValueIsValid(_listOfOutputStuff, "TrafficGen=", l_CurrentPC.IsTrafficGenerator.ToString)
                                WriteIfValueIsValid(_listOfOutputStuff, "TFTP=", l_CurrentPC.IsTftpServer.ToString)
                                WriteIfValueIsValid(_listOfOutputStuff, "AAA=", l_CurrentPC.IsAaaServer.ToString)
                                WriteIfValueIsValid(_listOfOutputStuff, "VPNCLIENT=", l_CurrentPC.IsVpnClient.ToString)
                            End If

                            If .DeviceType.ToString = [Enum].GetName(GetType(DeviceTypes), DeviceTypes.Router) Or .DeviceType.ToString = [Enum].GetName(GetType(DeviceTypes), DeviceTypes.Switch) Then
                                ' Series is written even when it is empty, unlike the interface
                                ' keys below, which are left out when they are Nothing.
                                _listOfOutputStuff.Add("Series=" & .Series)
                                WriteIfValueIsValid(_listOfOutputStuff, "Ethernet=", .Ethernet)
                                WriteIfValueIsValid(_listOfOutputStuff, "FastEthernet=", .FastEthernet)
                                WriteIfValueIsValid(_listOfOutputStuff, "GigabitEthernet=", .GigabitEthernet)
                                WriteIfValueIsValid(_listOfOutputStuff, "Serial=", .Serial)
                                WriteIfValueIsValid(_listOfOutputStuff, "BRI=", .Bri)
                                WriteIfValueIsValid(_listOfOutputStuff, "Console=", .Console)
                                If .DeviceType.ToString = [Enum].GetName(GetType(DeviceTypes), DeviceTypes.Router) Then
                                    WriteIfValueIsValid(_listOfOutputStuff, "DCE=", CType(l_Dev, Router).DCE)
                                    Dim l_CurrentRouter As Router = CType(l_Dev, Router)
                                End If
                            End If
                            'Put the Device caption and the section name in an Arraylist and put that in the main List
                            Dim l_ListToPressIntoService As New ArrayList
                            l_ListToPressIntoService.Add(l_ThisDeviceID)
                            l_ListToPressIntoService.Add(l_SectionName)
                            ' Stores [caption, section name]. GetDeviceID returns the first match,
                            ' so devices that share a caption all resolve to the section name of
                            ' the first one written.
                            l_ListOfAllNameIdPairs.Add(l_ListToPressIntoService)

                            _listOfOutputStuff.Add("")
                        End With
                    End If
                Next
                l_DevTypeCount = l_DevTypeCount + 1
            Loop Until l_DevTypeCount > 3


            ' Connector sections are numbered from 1 in the order GetConnectorData returns them,
            ' e.g. Connector1, Connector2.
            Dim l_CountOfConnectorWrittenToFile As Integer = 0

            'List all the Connectors
            For Each l_Ctr As ConnectorData In _Topology.GetConnectorData
                l_CountOfConnectorWrittenToFile = l_CountOfConnectorWrittenToFile + 1

                'Write the section name

                _listOfOutputStuff.Add("[Connector" & CStr(l_CountOfConnectorWrittenToFile) & "]")
                With l_Ctr
                    ' ConnectorType is compared as a string with the enum member name, so only a
                    ' value spelled exactly like the FrameRelay member selects the first branch.
                    _listOfOutputStuff.Add("connectortype=" & .ConnectorType)

                    Select Case .ConnectorType
                        Case [Enum].GetName(GetType(Selnero.NetworkDesigner.Connectors.ConnectorTypes), Selnero.NetworkDesigner.Connectors.ConnectorTypes.FrameRelay)
                            Dim l_CurrentConnectorData As FrameRelayConnectorData = TryCast(l_Ctr, FrameRelayConnectorData)
                            If Not l_CurrentConnectorData Is Nothing Then
                                With l_CurrentConnectorData
                                    _listOfOutputStuff.Add("Caption=" & .Caption)
                                    _listOfOutputStuff.Add("NumOfDevices=" & .NumOfDevices)
                                    ' The cloud is found in Children, not ShownDevices, by
                                    ' matching ID with CloudID. Only the first match is used, and
                                    ' if there is none, no xPos/yPos lines are written.
                                    For Each l_Device As Object In _Topology.Children
                                        Dim l_Dev As Device = TryCast(l_Device, Cloud)
                                        If Not l_Dev Is Nothing AndAlso l_Dev.ID = l_CurrentConnectorData.CloudID Then

                                            _listOfOutputStuff.Add("xPos=" & l_Dev.XPos)
                                            _listOfOutputStuff.Add("yPos=" & l_Dev.YPos)
                                            Exit For
                                        End If
                                    Next
                                    ' Node and InterfaceOnThisNode are indexed from 1 to
                                    ' NumOfDevices; a NumOfDevices of 0 writes no dev lines.
                                    For index As Integer = 1 To .NumOfDevices
                                        ' If the caption does not belong to a device written
                                        ' above, GetDeviceID returns Nothing, and concatenation
                                        ' writes an empty value such as "dev1name=".
                                        _listOfOutputStuff.Add("dev" & CStr(index) & "name=" & GetDeviceID(l_ListOfAllNameIdPairs, .Node(index).Caption))
                                        _listOfOutputStuff.Add("dev" & CStr(index) & "interface=" & .InterfaceOnThisNode(index).Caption)
                                    Next
                                    ' Exactly eight entries, Line1 to Line8, are always written
                                    ' from the connector's default indexed property.
                                    Dim l_LineIndex As Integer = 1
                                    Do
                                        _listOfOutputStuff.Add("Line" & CStr(l_LineIndex) & "=" & l_CurrentConnectorData(l_LineIndex))
                                        l_LineIndex = l_LineIndex + 1
                                    Loop Until l_LineIndex > 8
                                End With
                            End If
                        Case Else
                            ' Every connector other than frame relay is written as exactly two
                            ' endpoints, indexes 1 and 2, read through the connector's default
                            ' indexer.
                            For index As Integer = 1 To 2
                                Dim l_OtherDeviceID As String = l_Ctr(index).Caption
                                _listOfOutputStuff.Add("dev" & CStr(index) & "name=" & GetDeviceID(l_ListOfAllNameIdPairs, l_OtherDeviceID))
                                _listOfOutputStuff.Add("dev" & CStr(index) & "interface=" & .InterfaceOnThisNode(index).Caption)
                            Next
                    End Select

                    ' ISDN keys are added after the endpoint lines. CType throws
                    ' InvalidCastException if either interface is not a BriInterface. The ISDN
                    ' switch type is taken from the first endpoint only.
                    Dim l_IsdnData As ISDNConnectorData = TryCast(l_Ctr, ISDNConnectorData)
                    If Not l_IsdnData Is Nothing Then
                        Dim l_BriOne As BriInterface = CType(l_IsdnData.InterfaceOnThisNode(1), BriInterface)
                        Dim l_BriTwo As BriInterface = CType(l_IsdnData.InterfaceOnThisNode(2), BriInterface)
                        _listOfOutputStuff.Add("IsdnSwitchType=" & l_BriOne.IsdnSwitchType)
                        _listOfOutputStuff.Add("dev1Dial1=" & l_BriOne.DialerString)
                        _listOfOutputStuff.Add("dev1Spid1=" & l_BriOne.SpidOne)
                        _listOfOutputStuff.Add("dev1Spid2=" & l_BriOne.SpidTwo)
                        _listOfOutputStuff.Add("dev2Dial1=" & l_BriTwo.DialerString)
                        _listOfOutputStuff.Add("dev2Spid1=" & l_BriTwo.SpidOne)
                        _listOfOutputStuff.Add("dev2Spid2=" & l_BriTwo.SpidTwo)
                    End If
                    _listOfOutputStuff.Add("")

                End With
            Next

            Return _listOfOutputStuff
        End Function

#Region "Get Device Id"
        ''' <summary>
        ''' Linear search of [caption, section name] pairs. It returns the section name of the first
        ''' caption equal to _IdToLookFor (case-sensitive), or Nothing when none matches.
        ''' </summary>
        Private Function GetDeviceID(ByVal _ListToLookIn As ArrayList, ByVal _IdToLookFor As String) As String
            For Each l_NameId As ArrayList In _ListToLookIn
                If CStr(l_NameId(0)) = _IdToLookFor Then
                    Return l_NameId(1)
                End If
            Next
            Return Nothing
        End Function
#End Region


#End Region

#End Region

#Region "Test Purposes"
        ''' <summary>
        ''' Writes m_EntireTopology in readable form: each section name framed by "****", followed
        ''' by one "name : value" line per pair and a blank line. It assumes each section's item 0
        ''' is its name. The output file is created again on every call, replacing the previous
        ''' dump.
        ''' </summary>
        Public Sub DisplayTopology()
            Dim _Writer As StreamWriter
            'This method writes the EntireTopology ArrayList
            'to a file in a readable form

            Dim l_ThisAttributeName, l_ThisValue As String
            Dim l_ThisAttributeAndValueList As ArrayList
            Dim l_Str As String = ""

            For Each l_sectionList As ArrayList In m_EntireTopology
                l_Str = l_Str + "****" & CStr(l_sectionList.Item(0)) & "****" & vbNewLine

                For l_index As Integer = 1 To l_sectionList.Count - 1
                    l_ThisAttributeAndValueList = l_sectionList.Item(l_index)
                    'first item will be attribute name
                    l_ThisAttributeName = l_ThisAttributeAndValueList.Item(0)
                    l_ThisValue = l_ThisAttributeAndValueList.Item(1)

                    l_Str = l_Str + l_ThisAttributeName & " : " & l_ThisValue & vbNewLine

                Next
                l_Str = l_Str + vbNewLine
            Next

            _Writer = File.CreateText("c:\DisplayedOutput.top")
            _Writer.WriteLine(l_Str)
            _Writer.Close()
        End Sub
#End Region

    End Class
End Namespace
