' Builds WPF display pieces for one device model from its NVDataRow, then turns the user's add-on
' choices back into summary strings per interface type. The constructor does two things. It reads
' the row's default interface counts into a ListBox of read-only entries. It also builds one
' StackPanel per slot, each holding a label and a ComboBox whose nvComboBoxItem entries carry the
' interface counts of every option. The Ethernet, FastEthernet, GigabitEthernet, Serial and Bri
' properties later walk those panels, read each combo's current selection and join the nonzero
' default count with "slot/count" pairs. DisplayOptions shows all of these in one message box, and
' nvComboBoxItem builds its own caption so the combo shows text while the code reads numbers.
Imports System.Windows
Imports System.Windows.Controls
Imports Selnero.NetworkDesigner.Interfaces


Namespace NetworkDesigner.Miscellaneous
''' <summary>
''' The add-on list and default counts are filled only in the constructor. The combo selections
''' inside the panels can change afterwards, and every summary property reads them at call time.
''' </summary>
Public Class ModelInformationForGUI

    ''' <summary>
    ''' Filled once in the constructor with one entry per interface type that has a nonzero default
    ''' count.
    ''' </summary>
    Private m_DefaultInterfaces As New ListBox
    ''' <summary>
    ''' Holds one StackPanel per slot, in slot order, so index 0 is add-on #1.
    ''' </summary>
    Private m_ListOfOptionalAddons As New ArrayList
    ''' <summary>
    ''' Model, DeviceType and Series read through this row on each call rather than caching its
    ''' values.
    ''' </summary>
    Private m_DatabaseDetails As NVDataRow

    ''' <summary>
    ''' Snapshot of the row's default counts, taken in the constructor. Each summary property starts
    ''' from one of these, and Console returns its value directly.
    ''' </summary>
    Private m_DefaultEthernet As Integer
    Private m_DefaultFastEthernet As Integer
    Private m_DefaultGigabitEthernet As Integer
    Private m_DefaultSerial As Integer
    Private m_DefaultBri As Integer
    Private m_DefaultConsole As Integer


    ''' <summary>
    ''' The row must be stored first because both generators read from it. Once they have run, the
    ''' default ListBox and the add-on panels are complete and the summary properties can be used.
    ''' </summary>
    Public Sub New(ByVal _DeviceInfo As NVDataRow)
        m_DatabaseDetails = _DeviceInfo
        Call GenerateInformationOnDefaultInterfaces()
        Call GenerateAddonOptionsInformation()
    End Sub

    Public ReadOnly Property Model() As String
        Get
            Return m_DatabaseDetails.Model
        End Get
    End Property

    Public ReadOnly Property DeviceType() As String
        Get
            Return m_DatabaseDetails.DeviceType
        End Get
    End Property

    Public ReadOnly Property Series() As String
        Get
            Return m_DatabaseDetails.Series
        End Get
    End Property

    ''' <summary>
    ''' One-based: passing 1 returns the panel for add-on #1 (list index 0). Values below 1 or above
    ''' NumberOfAvailableAddons make the ArrayList throw ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property GetOptionalAddon(ByVal _NumberOfAddon As Integer) As StackPanel
        Get
            Return CType(m_ListOfOptionalAddons.Item(_NumberOfAddon - 1), StackPanel)
        End Get
    End Property

    ''' <summary>
    ''' Equals the row's Slots value as read in the constructor, because one panel is added per
    ''' slot, or 0 if Slots was below 1.
    ''' </summary>
    Public ReadOnly Property NumberOfAvailableAddons() As Integer
        Get
            Return m_ListOfOptionalAddons.Count
        End Get
    End Property

    ''' <summary>
    ''' The same ListBox instance is returned every time, so it can sit in only one WPF parent at a
    ''' time.
    ''' </summary>
    Public ReadOnly Property DefaultInterfaces() As ListBox
        Get
            Return m_DefaultInterfaces
        End Get
    End Property

    ''' <summary>
    ''' Caches the six default counts in fields, then adds a line only for each type whose count is
    ''' above zero. A model with no defaults therefore yields an empty ListBox.
    ''' </summary>
    Private Sub GenerateInformationOnDefaultInterfaces()
        With m_DatabaseDetails
            m_DefaultEthernet = .DefaultEthernetInterfaces
            m_DefaultFastEthernet = .DefaultFastEthernetInterfaces
            m_DefaultGigabitEthernet = .DefaultGigabitEthernetInterfaces
            m_DefaultSerial = .DefaultSerialInterfaces
            m_DefaultBri = .DefaultBriInterfaces
            m_DefaultConsole = .DefaultConsoleInterfaces
        End With

        ' Lines appear in the order Ethernet, FastEthernet, GigabitEthernet, Console, BRI, Serial,
        ' using the enum member name. With 2 Ethernet and 1 Console the list shows "Ethernet: 2"
        ' then "Console: 1".
        Dim BrandNewItem As ListBoxItem
        If m_DefaultEthernet > 0 Then
            BrandNewItem = New ListBoxItem
            ' Not focusable, so the entries behave as a read-only list rather than
            ' keyboard-focusable choices.
            BrandNewItem.Focusable = False
            BrandNewItem.Content = InterfaceTypes.Ethernet.ToString & ": " & m_DefaultEthernet
            m_DefaultInterfaces.Items.Add(BrandNewItem)

        End If
        If m_DefaultFastEthernet > 0 Then
            BrandNewItem = New ListBoxItem
            BrandNewItem.Focusable = False
            BrandNewItem.Content = InterfaceTypes.FastEthernet.ToString & ": " & m_DefaultFastEthernet
            m_DefaultInterfaces.Items.Add(BrandNewItem)

        End If
        If m_DefaultGigabitEthernet > 0 Then
            BrandNewItem = New ListBoxItem
            BrandNewItem.Focusable = False
            BrandNewItem.Content = InterfaceTypes.GigabitEthernet.ToString & ": " & m_DefaultGigabitEthernet
            m_DefaultInterfaces.Items.Add(BrandNewItem)

        End If
        If m_DefaultConsole > 0 Then
            BrandNewItem = New ListBoxItem
            BrandNewItem.Focusable = False
            BrandNewItem.Content = InterfaceTypes.Console.ToString & ": " & m_DefaultConsole
            m_DefaultInterfaces.Items.Add(BrandNewItem)

        End If
        If m_DefaultBri > 0 Then
            BrandNewItem = New ListBoxItem
            BrandNewItem.Focusable = False
            BrandNewItem.Content = InterfaceTypes.BRI.ToString & ": " & m_DefaultBri
            m_DefaultInterfaces.Items.Add(BrandNewItem)

        End If
        If m_DefaultSerial > 0 Then
            BrandNewItem = New ListBoxItem
            BrandNewItem.Focusable = False
            BrandNewItem.Content = InterfaceTypes.Serial.ToString & ": " & m_DefaultSerial
            m_DefaultInterfaces.Items.Add(BrandNewItem)

        End If
    End Sub

    ''' <summary>
    ''' Builds Slots panels, numbered from 1 in the label text. Every slot offers the same option
    ''' list, but each combo gets its own nvComboBoxItem instances because a WPF element can have
    ''' only one parent. With Slots = 2 and NumberOfOptions = 3 the result is two panels, each with
    ''' a three-item combo.
    ''' </summary>
    Private Sub GenerateAddonOptionsInformation()
        With m_DatabaseDetails
            For i As Integer = 1 To .Slots
                Dim BrandNewStackPanel As New StackPanel
                BrandNewStackPanel.Orientation = Orientation.Horizontal
                Dim BrandNewLabel As New Label
                BrandNewLabel.Content = "Add-on #" & i
                Dim BrandNewComboBox As New ComboBox
                ' Option numbers run from 1 to NumberOfOptions. The lookup below only knows
                ' options 1 through 9, so any higher option produces an item with all counts 0 and
                ' an empty caption.
                For ii As Integer = 1 To .NumberOfOptions
                    Dim NumberOf_Ethernet As Integer = GetNumberOfInterfacesOfThisTypeOnThisOption(ii, InterfaceTypes.Ethernet)
                    Dim NumberOf_FastEthernet As Integer = GetNumberOfInterfacesOfThisTypeOnThisOption(ii, InterfaceTypes.FastEthernet)
                    Dim NumberOf_GigabitEthernet As Integer = GetNumberOfInterfacesOfThisTypeOnThisOption(ii, InterfaceTypes.GigabitEthernet)
                    Dim NumberOf_Serial As Integer = GetNumberOfInterfacesOfThisTypeOnThisOption(ii, InterfaceTypes.Serial)
                    Dim NumberOf_Bri As Integer = GetNumberOfInterfacesOfThisTypeOnThisOption(ii, InterfaceTypes.BRI)

                    Dim ComboItemCarryingInterfaceInformation As New nvComboBoxItem(NumberOf_Ethernet, NumberOf_FastEthernet, NumberOf_GigabitEthernet, NumberOf_Serial, NumberOf_Bri)

                    BrandNewComboBox.Items.Add(ComboItemCarryingInterfaceInformation)
                Next
                ' Preselecting means every slot already has a selected item when the summary
                ' properties read SelectedItem.
                BrandNewComboBox.SelectedIndex = 0 'What's the sense of forcing the user to make its selection if it can be done by default?  I don't see any.
                BrandNewStackPanel.Children.Add(BrandNewLabel)
                BrandNewStackPanel.Children.Add(BrandNewComboBox)
                ' Added in slot order, which lets GetOptionalAddon and the summary properties
                ' treat list index as slot number minus one.
                Me.m_ListOfOptionalAddons.Add(BrandNewStackPanel)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Maps an option number from 1 to 9 and an interface type to the matching per-option column of
    ''' the row. Any other option number matches no Case, and so does a type with no per-option
    ''' column such as Console. In that case the function ends without Return and VB yields the
    ''' Integer default 0.
    ''' </summary>
    Private Function GetNumberOfInterfacesOfThisTypeOnThisOption(ByVal _OptionNumber As Integer, ByVal _InterfaceType As InterfaceTypes) As Integer
        With m_DatabaseDetails
            Select Case _OptionNumber
                Case 1
                    Select Case _InterfaceType
                        Case InterfaceTypes.Ethernet
                            Return .EthernetInterfacesOnOptionOne
                        Case InterfaceTypes.FastEthernet
                            Return .FastEthernetInterfacesOnOptionOne
                        Case InterfaceTypes.GigabitEthernet
                            Return .GigabitEthernetInterfacesOnOptionOne
                        Case InterfaceTypes.BRI
                            Return .BriInterfacesOnOptionOne
                        Case InterfaceTypes.Serial
                            Return .SerialInterfacesOnOptionOne
                    End Select
                Case 2
                    Select Case _InterfaceType
                        Case InterfaceTypes.Ethernet
                            Return .EthernetInterfacesOnOptionTwo
                        Case InterfaceTypes.FastEthernet
                            Return .FastEthernetInterfacesOnOptionTwo
                        Case InterfaceTypes.GigabitEthernet
                            Return .GigabitEthernetInterfacesOnOptionTwo
                        Case InterfaceTypes.BRI
                            Return .BriInterfacesOnOptionTwo
                        Case InterfaceTypes.Serial
                            Return .SerialInterfacesOnOptionTwo
                    End Select
                Case 3
                    Select Case _InterfaceType
                        Case InterfaceTypes.Ethernet
                            Return .EthernetInterfacesOnOptionThree
                        Case InterfaceTypes.FastEthernet
                            Return .FastEthernetInterfacesOnOptionThree
                        Case InterfaceTypes.GigabitEthernet
                            Return .GigabitEthernetInterfacesOnOptionThree
                        Case InterfaceTypes.BRI
                            Return .BriInterfacesOnOptionThree
                        Case InterfaceTypes.Serial
                            Return .SerialInterfacesOnOptionThree
                    End Select
                Case 4
                    Select Case _InterfaceType
                        Case InterfaceTypes.Ethernet
                            Return .EthernetInterfacesOnOptionFour
                        Case InterfaceTypes.FastEthernet
                            Return .FastEthernetInterfacesOnOptionFour
                        Case InterfaceTypes.GigabitEthernet
                            Return .GigabitEthernetInterfacesOnOptionFour
                        Case InterfaceTypes.BRI
                            Return .BriInterfacesOnOptionFour
                        Case InterfaceTypes.Serial
                            Return .SerialInterfacesOnOptionFour
                    End Select
                Case 5
                    Select Case _InterfaceType
                        Case InterfaceTypes.Ethernet
                            Return .EthernetInterfacesOnOptionFive
                        Case InterfaceTypes.FastEthernet
                            Return .FastEthernetInterfacesOnOptionFive
                        Case InterfaceTypes.GigabitEthernet
                            Return .GigabitEthernetInterfacesOnOptionFive
                        Case InterfaceTypes.BRI
                            Return .BriInterfacesOnOptionFive
                        Case InterfaceTypes.Serial
                            Return .SerialInterfacesOnOptionFive
                    End Select
                Case 6
                    Select Case _InterfaceType
                        Case InterfaceTypes.Ethernet
                            Return .EthernetInterfacesOnOptionSix
                        Case InterfaceTypes.FastEthernet
                            Return .FastEthernetInterfacesOnOptionSix
                        Case InterfaceTypes.GigabitEthernet
                            Return .GigabitEthernetInterfacesOnOptionSix
                        Case InterfaceTypes.BRI
                            Return .BriInterfacesOnOptionSix
                        Case InterfaceTypes.Serial
                            Return .SerialInterfacesOnOptionSix
                    End Select
                Case 7
                    Select Case _InterfaceType
                        Case InterfaceTypes.Ethernet
                            Return .EthernetInterfacesOnOptionSeven
                        Case InterfaceTypes.FastEthernet
                            Return .FastEthernetInterfacesOnOptionSeven
                        Case InterfaceTypes.GigabitEthernet
                            Return .GigabitEthernetInterfacesOnOptionSeven
                        Case InterfaceTypes.BRI
                            Return .BriInterfacesOnOptionSeven
                        Case InterfaceTypes.Serial
                            Return .SerialInterfacesOnOptionSeven
                    End Select
                Case 8
                    Select Case _InterfaceType
                        Case InterfaceTypes.Ethernet
                            Return .EthernetInterfacesOnOptionEight
                        Case InterfaceTypes.FastEthernet
                            Return .FastEthernetInterfacesOnOptionEight
                        Case InterfaceTypes.GigabitEthernet
                            Return .GigabitEthernetInterfacesOnOptionEight
                        Case InterfaceTypes.BRI
                            Return .BriInterfacesOnOptionEight
                        Case InterfaceTypes.Serial
                            Return .SerialInterfacesOnOptionEight
                    End Select
                Case 9
                    Select Case _InterfaceType
                        Case InterfaceTypes.Ethernet
                            Return .EthernetInterfacesOnOptionNine
                        Case InterfaceTypes.FastEthernet
                            Return .FastEthernetInterfacesOnOptionNine
                        Case InterfaceTypes.GigabitEthernet
                            Return .GigabitEthernetInterfacesOnOptionNine
                        Case InterfaceTypes.BRI
                            Return .BriInterfacesOnOptionNine
                        Case InterfaceTypes.Serial
                            Return .SerialInterfacesOnOptionNine
                    End Select
            End Select
        End With
    End Function

    ''' <summary>
    ''' Joins the default Ethernet count with one "slot/count" pair per add-on whose selected option
    ''' has Ethernet ports, reading slots 0 to _NumberOfOptions-1. The slot written is the
    ''' zero-based list index.
    ''' </summary>
    Public ReadOnly Property Ethernet(ByVal _NumberOfOptions As Integer) As String
        Get


            ' The Integer is converted implicitly, so a default of 2 becomes "2". If
            ' _NumberOfOptions is 0 or less the loop is skipped and this string is returned
            ' unchanged.
            Dim TotalNumberOfEthernets As String = m_DefaultEthernet

            For iCurrentOptionNumber As Integer = 0 To _NumberOfOptions - 1
                ' Only the default value can match here. Once anything is appended the string is
                ' never "0", and if nothing was appended it is empty, so at most the first pass
                ' clears it.
                If TotalNumberOfEthernets = CStr(0) Then TotalNumberOfEthernets = String.Empty 'This guy was supposed to be initialized at zero from m_DefaultEthernet.  This clears it out.
                ' _NumberOfOptions must not exceed NumberOfAvailableAddons, or Item throws.
                Dim CurrentStackPanel = DirectCast(m_ListOfOptionalAddons.Item(iCurrentOptionNumber), StackPanel)
                ' Each panel holds a Label and a ComboBox; TryCast skips the Label. A combo with
                ' no selection, or one whose item is not an nvComboBoxItem, adds nothing.
                For Each o In CurrentStackPanel.Children
                    Dim CurrentCombo = TryCast(o, ComboBox)
                    If CurrentCombo IsNot Nothing Then
                        Dim CurrentListBoxItem As nvComboBoxItem = TryCast(CurrentCombo.SelectedItem, nvComboBoxItem)
                        If CurrentListBoxItem IsNot Nothing Then
                            If CurrentListBoxItem.Ethernet > 0 Then
                                ' A comma is added only when something is already present, so a
                                ' nonzero default count leads. Example: default 2, slot 0 selects
                                ' 4 Ethernet, slot 1 selects 0 gives "2,0/4"; with default 0 the
                                ' same choices give "0/4".
                                If TotalNumberOfEthernets <> String.Empty Then TotalNumberOfEthernets += ","
                                TotalNumberOfEthernets += iCurrentOptionNumber & "/" & CurrentListBoxItem.Ethernet
                            End If
                        End If
                    End If
                Next
            Next
            ' With default 0 and no selected option carrying this type, the string was cleared to
            ' empty, and this restores "0".
            If String.IsNullOrEmpty(TotalNumberOfEthernets) Then TotalNumberOfEthernets = CStr(0)

            Return TotalNumberOfEthernets
        End Get
       
    End Property


    ''' <summary>
    ''' Same aggregation as Ethernet, with an optional start. When _startIndex is 0, slots 0 to
    ''' _NumberOfOptions-1 are read and labelled with their zero-based index. When it is above 0,
    ''' the loop value is used as the label but the list entry read is one lower. For example,
    ''' _startIndex 1 with _NumberOfOptions 2 reads entries 0 and 1 and labels them "1/…" and "2/…".
    ''' </summary>
    Public ReadOnly Property FastEthernet(ByVal _NumberOfOptions As Integer, Optional ByVal _startIndex As Integer = 0) As String
        Get
            Dim index As Integer
            Dim TotalNumberOfFastEthernets As String = m_DefaultFastEthernet
            ' Max is exclusive, so the loop runs exactly _NumberOfOptions times.
            Dim Max As Integer = _startIndex + _NumberOfOptions
            For iCurrentOptionNumber As Integer = _startIndex To Max - 1
                If TotalNumberOfFastEthernets = CStr(0) Then TotalNumberOfFastEthernets = String.Empty 'This guy was supposed to be initialized at zero from m_DefaultFastEthernet.  This clears it out.
                If _startIndex > 0 Then
                    index = iCurrentOptionNumber - 1
                Else
                    index = iCurrentOptionNumber
                End If
                ' The entry read must exist. The highest index read is
                ' _startIndex+_NumberOfOptions-2 when _startIndex is above 0, otherwise
                ' _NumberOfOptions-1.
                Dim CurrentStackPanel = DirectCast(m_ListOfOptionalAddons.Item(index), StackPanel)
                For Each o In CurrentStackPanel.Children
                    Dim CurrentCombo = TryCast(o, ComboBox)
                    If CurrentCombo IsNot Nothing Then
                        Dim CurrentListBoxItem As nvComboBoxItem = TryCast(CurrentCombo.SelectedItem, nvComboBoxItem)
                        If CurrentListBoxItem IsNot Nothing Then
                            If CurrentListBoxItem.FastEthernet > 0 Then
                                If TotalNumberOfFastEthernets <> String.Empty Then TotalNumberOfFastEthernets += ","
                                ' The label uses the loop value, not the adjusted index used to
                                ' read the list.
                                TotalNumberOfFastEthernets += iCurrentOptionNumber & "/" & CurrentListBoxItem.FastEthernet
                            End If
                        End If
                    End If
                Next
            Next
            If String.IsNullOrEmpty(TotalNumberOfFastEthernets) Then TotalNumberOfFastEthernets = CStr(0)

            Return TotalNumberOfFastEthernets
        End Get
    End Property


    ''' <summary>
    ''' Mirrors FastEthernet step for step, including the one-lower list read when _startIndex is
    ''' above 0. It starts from m_DefaultGigabitEthernet and reads each selected item's
    ''' GigabitEthernet count.
    ''' </summary>
    Public ReadOnly Property GigabitEthernet(ByVal _NumberOfOptions As Integer, Optional ByVal _startIndex As Integer = 0) As String
        Get
            Dim index As Integer
            Dim TotalNumberOfGigabitEthernets As String = m_DefaultGigabitEthernet
            Dim Max As Integer = _startIndex + _NumberOfOptions
            For iCurrentOptionNumber As Integer = _startIndex To Max - 1
                If TotalNumberOfGigabitEthernets = CStr(0) Then TotalNumberOfGigabitEthernets = String.Empty 'This guy was supposed to be initialized at zero from m_DefaultGigabitEthernet.  This clears it out.
                If _startIndex > 0 Then
                    index = iCurrentOptionNumber - 1
                Else
                    index = iCurrentOptionNumber
                End If
                Dim CurrentStackPanel = DirectCast(m_ListOfOptionalAddons.Item(index), StackPanel)
                For Each o In CurrentStackPanel.Children
                    Dim CurrentCombo = TryCast(o, ComboBox)
                    If CurrentCombo IsNot Nothing Then
                        Dim CurrentListBoxItem As nvComboBoxItem = TryCast(CurrentCombo.SelectedItem, nvComboBoxItem)
                        If CurrentListBoxItem IsNot Nothing Then
                            If CurrentListBoxItem.GigabitEthernet > 0 Then
                                If TotalNumberOfGigabitEthernets <> String.Empty Then TotalNumberOfGigabitEthernets += ","
                                TotalNumberOfGigabitEthernets += iCurrentOptionNumber & "/" & CurrentListBoxItem.GigabitEthernet
                            End If
                        End If
                    End If
                Next
            Next
            If String.IsNullOrEmpty(TotalNumberOfGigabitEthernets) Then TotalNumberOfGigabitEthernets = CStr(0)

            Return TotalNumberOfGigabitEthernets
        End Get
    End Property

    ''' <summary>
    ''' Same logic as Ethernet over slots 0 to _NumberOfOptions-1, using Serial counts. For example,
    ''' default 0 with slot 1 selecting an option with 2 serial ports gives "1/2".
    ''' </summary>
    Public ReadOnly Property Serial(ByVal _NumberOfOptions As Integer) As String
        Get
            Dim TotalNumberOfSerial As String = m_DefaultSerial
            For iCurrentOptionNumber As Integer = 0 To _NumberOfOptions - 1
                If TotalNumberOfSerial = CStr(0) Then TotalNumberOfSerial = String.Empty 'This guy was supposed to be initialized at zero from m_DefaultSerial.  This clears it out.
                Dim CurrentStackPanel = DirectCast(m_ListOfOptionalAddons.Item(iCurrentOptionNumber), StackPanel)
                For Each o In CurrentStackPanel.Children
                    Dim CurrentCombo = TryCast(o, ComboBox)
                    If CurrentCombo IsNot Nothing Then
                        Dim CurrentListBoxItem As nvComboBoxItem = TryCast(CurrentCombo.SelectedItem, nvComboBoxItem)
                        If CurrentListBoxItem IsNot Nothing Then
                            If CurrentListBoxItem.Serial > 0 Then
                                If TotalNumberOfSerial <> String.Empty Then TotalNumberOfSerial += ","
                                TotalNumberOfSerial += iCurrentOptionNumber & "/" & CurrentListBoxItem.Serial
                            End If
                        End If
                    End If
                Next
            Next
            If String.IsNullOrEmpty(TotalNumberOfSerial) Then TotalNumberOfSerial = CStr(0)

            Return TotalNumberOfSerial
        End Get
    End Property

    ''' <summary>
    ''' Same logic as Serial using BRI counts. A default of 1 with no BRI on any selected option
    ''' returns "1".
    ''' </summary>
    Public ReadOnly Property Bri(ByVal _NumberOfOptions As Integer) As String
        Get
            Dim TotalNumberOfBri As String = m_DefaultBri
            For iCurrentOptionNumber As Integer = 0 To _NumberOfOptions - 1
                If TotalNumberOfBri = CStr(0) Then TotalNumberOfBri = String.Empty 'This guy was supposed to be initialized at zero from m_DefaultBri.  This clears it out.
                Dim CurrentStackPanel = DirectCast(m_ListOfOptionalAddons.Item(iCurrentOptionNumber), StackPanel)
                For Each o In CurrentStackPanel.Children
                    Dim CurrentCombo = TryCast(o, ComboBox)
                    If CurrentCombo IsNot Nothing Then
                        Dim CurrentListBoxItem As nvComboBoxItem = TryCast(CurrentCombo.SelectedItem, nvComboBoxItem)
                        If CurrentListBoxItem IsNot Nothing Then
                            If CurrentListBoxItem.Bri > 0 Then
                                If TotalNumberOfBri <> String.Empty Then TotalNumberOfBri += ","
                                TotalNumberOfBri += iCurrentOptionNumber & "/" & CurrentListBoxItem.Bri
                            End If
                        End If
                    End If
                Next
            Next
            If String.IsNullOrEmpty(TotalNumberOfBri) Then TotalNumberOfBri = CStr(0)

            Return TotalNumberOfBri
        End Get
    End Property

    ''' <summary>
    ''' Returns only the default count, because the per-option lookup has no console column and
    ''' nvComboBoxItem carries no console count.
    ''' </summary>
    Public ReadOnly Property Console() As String
        Get
            Return m_DefaultConsole.ToString
        End Get
    End Property

    ''' <summary>
    ''' Builds a six-line summary and shows it in a blocking WPF MessageBox. FastEthernet and
    ''' GigabitEthernet get their default _startIndex of 0, so all five aggregated properties cover
    ''' slots 0 to _NumberOfOptions-1. Passing more options than there are panels throws before
    ''' anything is shown.
    ''' </summary>
    Public Sub DisplayOptions(ByVal _NumberOfOptions As Integer)
        Dim InfoString As String = "Ethernet: " & Me.Ethernet(_NumberOfOptions) & _
                                 vbCrLf & "FastEthernet: " & Me.FastEthernet(_NumberOfOptions) & _
                                 vbCrLf & "GigabitEthernet: " & Me.GigabitEthernet(_NumberOfOptions) & _
                                 vbCrLf & "Serial: " & Me.Serial(_NumberOfOptions) & _
                                 vbCrLf & "Bri: " & Me.Bri(_NumberOfOptions) & _
                                 vbCrLf & "Console: " & Me.Console
        MessageBox.Show(InfoString)
    End Sub
End Class


''' <summary>
''' ComboBox entry that carries the five interface counts of one add-on option and shows them as
''' text. The counts are set only in the constructor and exposed read-only, so callers read numbers
''' from the selected item while the combo displays the caption.
''' </summary>
Public Class nvComboBoxItem 'nv for nonarsehole View
    Inherits ComboBoxItem

    ''' <summary>
    ''' Starts empty so the emptiness checks in GenerateCaption decide correctly when a separator is
    ''' needed.
    ''' </summary>
    Private m_Caption As String = ""

    Private m_NumberOfEthernet As Integer
    Private m_NumberOfFastEthernet As Integer
    Private m_NumberOfGigabitEthernet As Integer
    Private m_NumberOfSerial As Integer
    Private m_NumberOfBri As Integer

    Public Sub New(ByVal _NumberOfEthernet As Integer, _
                   ByVal _NumberOfFastEthernet As Integer, _
                   ByVal _NumberOfGigabitEthernet As Integer, _
                   ByVal _NumberOfSerial As Integer, _
                   ByVal _NumberOfBri As Integer)
        m_NumberOfEthernet = _NumberOfEthernet
        m_NumberOfFastEthernet = _NumberOfFastEthernet
        m_NumberOfGigabitEthernet = _NumberOfGigabitEthernet
        m_NumberOfSerial = _NumberOfSerial
        m_NumberOfBri = _NumberOfBri
        ' Runs last because it reads all five stored counts.
        GenerateCaption()
    End Sub

    Public ReadOnly Property Ethernet() As Integer
        Get
            Return m_NumberOfEthernet
        End Get
    End Property

    Public ReadOnly Property FastEthernet() As Integer
        Get
            Return m_NumberOfFastEthernet
        End Get
    End Property

    Public ReadOnly Property GigabitEthernet() As Integer
        Get
            Return m_NumberOfGigabitEthernet
        End Get
    End Property

    Public ReadOnly Property Serial() As Integer
        Get
            Return m_NumberOfSerial
        End Get
    End Property

    Public ReadOnly Property Bri() As Integer
        Get
            Return m_NumberOfBri
        End Get
    End Property

    ''' <summary>
    ''' Joins each nonzero count with its type name, comma-separated, in the order Ethernet,
    ''' FastEthernet, GigabitEthernet, Serial, BRI. Counts (0, 2, 0, 1, 0) give "2 FastEthernet, 1
    ''' Serial", and all zeros leave the caption empty.
    ''' </summary>
    Private Sub GenerateCaption()

        ' Ethernet comes first, so it never needs a leading separator.
        If m_NumberOfEthernet > 0 Then
            m_Caption += m_NumberOfEthernet & " " & InterfaceTypes.Ethernet.ToString
        End If
        If m_NumberOfFastEthernet > 0 Then
            If m_Caption <> String.Empty Then
                m_Caption += ", "
            End If
            m_Caption += m_NumberOfFastEthernet & " " & InterfaceTypes.FastEthernet.ToString
        End If
        If m_NumberOfGigabitEthernet > 0 Then
            If m_Caption <> String.Empty Then
                m_Caption += ", "
            End If
            m_Caption += m_NumberOfGigabitEthernet & " " & InterfaceTypes.GigabitEthernet.ToString
        End If
        If m_NumberOfSerial > 0 Then
            If m_Caption <> String.Empty Then
                m_Caption += ", "
            End If
            m_Caption += m_NumberOfSerial & " " & InterfaceTypes.Serial.ToString
        End If
        If m_NumberOfBri > 0 Then
            If m_Caption <> String.Empty Then
                m_Caption += ", "
            End If
            m_Caption += m_NumberOfBri & " " & InterfaceTypes.BRI.ToString
        End If


        ' Setting Content makes the combo display the caption for this item, both in the drop-down
        ' and as the current selection.
        Me.Content = m_Caption

    End Sub

End Class
End Namespace
