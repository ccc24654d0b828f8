Imports System.IO
Imports System.Text
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Media.Imaging
Imports System.Xml
Imports System.Xml.Serialization
Imports NetSim.WindowExtensions
Imports Selnero.NetworkDesigner.Miscellaneous

''' <summary>
''' The program's shared helpers: the user's settings, the folders and files NetSim keeps its data
''' in, and small conversions used by the windows. No field holds a WPF type, so the module loads
''' without the WPF assemblies.
''' </summary>
Public Module Common

#Region "Settings and paths"

    Public Function MyUserSettings() As Settings
        Return Settings.Default
    End Function

    ''' <summary>
    ''' The per-user data folder, the one the engine keeps its licence files in.
    ''' </summary>
    Private Function MyUserAppDataDirectory() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Selnero Software", "Selnero NetSim")
    End Function

    ''' <summary>
    ''' The folder shared by all users (lab databases, samples, cache), as the updater names it.
    ''' </summary>
    Public Function MyCommonApplicationDataDirectory() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Selnero Software", "Selnero NetSim " & My.Application.Info.Version.Major)
    End Function

    Public Function MyUserNetSimDocumentsDirectory() As String
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Selnero NetSim")
    End Function

    ''' <summary>
    ''' The folder app.config sends the log files to.
    ''' </summary>
    Public Function MyLogsDirectory() As String
        Return Path.Combine(MyUserAppDataDirectory(), "Logs")
    End Function

    ' The four lists below are each kept in one XML file; the callers write and read these paths.
    Public Function MyRecentLabsDirectory() As String
        Return Path.Combine(MyUserAppDataDirectory(), "RecentLabs.xml")
    End Function

    Public Function MySavedLabsDirectory() As String
        Return Path.Combine(MyUserAppDataDirectory(), "SavedLabs.xml")
    End Function

    Public Function MyRecentDevicesDirectory() As String
        Return Path.Combine(MyUserAppDataDirectory(), "RecentDevices.xml")
    End Function

    Public Function MySavedTopologiesDirectory() As String
        Return Path.Combine(MyUserAppDataDirectory(), "SavedTopologies.xml")
    End Function

    Public Function MyUserManualDirectory() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, MyUserSettings().UserManualFileName)
    End Function

    ''' <summary>
    ''' The release notes (a serialized list of ReleaseNote) are installed beside NetSim.exe.
    ''' </summary>
    Public Function MyReleaseNotesPath() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ReleaseNotes.xml")
    End Function

    ''' <summary>
    ''' The updater program (UpdaterUI.exe) is installed beside NetSim.exe.
    ''' </summary>
    Public Function MyUpdaterPath() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdaterUI.exe")
    End Function

    ''' <summary>
    ''' The lab database the updater fills (same file as the updater's).
    ''' </summary>
    Public Function MyStandardDBConnectionString() As String
        Return "Data Source=" & Path.Combine(MyCommonApplicationDataDirectory(), "NetsimData.sdf")
    End Function

    ''' <summary>
    ''' The database of the labs the user compiles.
    ''' </summary>
    Public Function MyCustomDBConnectionString() As String
        Return "Data Source=" & Path.Combine(MyCommonApplicationDataDirectory(), "NetsimDataCustom.sdf")
    End Function

    ''' <summary>
    ''' Same reading rules as RecentLabItem.ReturnRecentLabItemsFromXmlFile: a missing or unreadable
    ''' file gives an empty list.
    ''' </summary>
    Public Function ReturnRecentDevicesFromXmlFile(ByVal pFilePath As String) As LimitedObservableCollection(Of RecentDevice)
        Dim lDevices As New LimitedObservableCollection(Of RecentDevice)
        If File.Exists(pFilePath) Then
            Try
                Using reader As New StreamReader(pFilePath)
                    lDevices = CType(New XmlSerializer(lDevices.GetType()).Deserialize(XmlReader.Create(reader)), LimitedObservableCollection(Of RecentDevice))
                End Using
            Catch ex As Exception
                Application.Logger.Warn(String.Format("There was an error opening the xml file '{0}'; {1}", pFilePath, ex.ToString()))
            End Try
        End If
        Return lDevices
    End Function

#End Region

#Region "Functions of NetSim.Data's Common"

    Public Function ReturnNewFile(ByVal pFilePath As String, ByVal pFileType As NetSim.Data.FileType) As NetSim.Data.SimFile
        Return NetSim.Data.Common.ReturnNewFile(pFilePath, pFileType)
    End Function

    Public Function ReturnNetworkConfigurationDeviceCount(ByVal pFilePath As String) As Integer
        Return NetSim.Data.Common.ReturnNetworkConfigurationDeviceCount(pFilePath)
    End Function

    Public Function ByteArraysEqual(ByRef first() As Byte, ByRef second() As Byte) As Boolean
        Return NetSim.Data.Common.ByteArraysEqual(first, second)
    End Function

    Public Function GetUnixTimestamp(ByVal pDate As DateTime) As Integer
        Return NetSim.Data.Common.GetUnixTimestamp(pDate)
    End Function

#End Region

#Region "Configurations"

    ''' <summary>
    ''' One device file per running configuration, in device order (the order LabLoader loads them
    ''' back in).
    ''' </summary>
    Public Function GetConvertedFileList(ByVal pConfigs As List(Of String)) As List(Of NetSim.Data.SimFile)
        Dim lFiles As New List(Of NetSim.Data.SimFile)
        For i As Integer = 0 To pConfigs.Count - 1
            lFiles.Add(New NetSim.Data.SimFile(CStr(i + 1), pConfigs(i), NetSim.Data.FileType.LoadingRTR, GetUnixTimestamp(Now), i))
        Next
        Return lFiles
    End Function

    ''' <summary>
    ''' The lines of each configuration, as the grader compares them.
    ''' </summary>
    Public Function GetConvertedDataList(ByVal pConfigs As List(Of String)) As List(Of String())
        Return pConfigs.Select(Function(c) c.Split({vbCrLf, vbLf, vbCr}, StringSplitOptions.None)).ToList()
    End Function

    Public Function GetConvertedDataList(ByVal pFiles As List(Of NetSim.Data.LabFile)) As List(Of String())
        Return GetConvertedDataList(pFiles.Select(Function(f) Encoding.ASCII.GetString(f.Data)).ToList())
    End Function

    ''' <summary>
    ''' Holding Ctrl and Shift while grading asks for the solution files instead of the lab's own.
    ''' </summary>
    Public Function PromptForSolutions() As Boolean
        Return Keyboard.Modifiers = (ModifierKeys.Control Or ModifierKeys.Shift)
    End Function

#End Region

#Region "Fonts and colours"

    ''' <summary>
    ''' The lists are built once (FontFetchWorker builds them at start-up) and kept here.
    ''' </summary>
    Private NotInheritable Class FontCache
        Public Shared All As List(Of FontFamily)
        Public Shared FixedWidth As List(Of FontFamily)
    End Class

    Public Function UsableFonts() As List(Of FontFamily)
        SyncLock GetType(FontCache)
            If FontCache.All Is Nothing Then
                FontCache.All = Fonts.SystemFontFamilies.OrderBy(Function(f) f.Source).ToList()
            End If
            Return FontCache.All
        End SyncLock
    End Function

    ''' <summary>
    ''' A font is fixed width when a narrow and a wide letter take the same advance.
    ''' </summary>
    Public Function UsableFixedWidthFonts() As List(Of FontFamily)
        SyncLock GetType(FontCache)
            If FontCache.FixedWidth Is Nothing Then
                FontCache.FixedWidth = UsableFonts().Where(Function(f) IsFixedWidth(f)).ToList()
            End If
            Return FontCache.FixedWidth
        End SyncLock
    End Function

    Private Function IsFixedWidth(ByVal pFamily As FontFamily) As Boolean
        Dim lGlyphs As GlyphTypeface = Nothing
        Try
            If Not New Typeface(pFamily, FontStyles.Normal, FontWeights.Normal, FontStretches.Normal).TryGetGlyphTypeface(lGlyphs) Then Return False
            Dim lNarrow, lWide As UShort
            If Not (lGlyphs.CharacterToGlyphMap.TryGetValue(AscW("i"c), lNarrow) AndAlso lGlyphs.CharacterToGlyphMap.TryGetValue(AscW("W"c), lWide)) Then Return False
            Return lGlyphs.AdvanceWidths(lNarrow) = lGlyphs.AdvanceWidths(lWide)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function UsableFontSizes() As List(Of Integer)
        Return New List(Of Integer) From {8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24}
    End Function

    Public Function UsableFontWeights() As List(Of FontWeight)
        Return New List(Of FontWeight) From {FontWeights.Light, FontWeights.Normal, FontWeights.Medium, FontWeights.SemiBold, FontWeights.Bold, FontWeights.ExtraBold}
    End Function

    Public Function ToSystemDrawingColor(ByVal pColor As Color) As System.Drawing.Color
        Return System.Drawing.Color.FromArgb(pColor.A, pColor.R, pColor.G, pColor.B)
    End Function

    Public Function ToMediaColor(ByVal pColor As System.Drawing.Color) As Color
        Return Color.FromArgb(pColor.A, pColor.R, pColor.G, pColor.B)
    End Function

    Public Function ToImageSource(ByVal pIcon As System.Drawing.Icon) As ImageSource
        Return Imaging.CreateBitmapSourceFromHIcon(pIcon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
    End Function

#End Region

#Region "Controls"

    ''' <summary>
    ''' Selects the item whose text is pValue; nothing changes when no item has that text.
    ''' </summary>
    Public Sub SelectStringItem(ByVal pSelector As Selector, ByVal pValue As Object)
        Dim lText As String = CStr(pValue)
        For Each lItem As Object In pSelector.Items
            Dim lContent As Object = If(TypeOf lItem Is ContentControl, DirectCast(lItem, ContentControl).Content, lItem)
            If lContent IsNot Nothing AndAlso lContent.ToString() = lText Then
                pSelector.SelectedItem = lItem
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The dropped file when exactly one file with extension pExtension is dragged; otherwise "".
    ''' </summary>
    Public Function GetSingleFileDrop(ByVal e As DragEventArgs, ByVal pExtension As String) As String
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim lFiles() As String = TryCast(e.Data.GetData(DataFormats.FileDrop), String())
            If lFiles IsNot Nothing AndAlso lFiles.Length = 1 AndAlso String.Equals(Path.GetExtension(lFiles(0)), pExtension, StringComparison.OrdinalIgnoreCase) Then
                Return lFiles(0)
            End If
        End If
        Return ""
    End Function

    Public Function GetSingleFileDragEffects(ByVal e As DragEventArgs, ByVal pExtension As String) As DragDropEffects
        Return If(GetSingleFileDrop(e, pExtension) <> "", DragDropEffects.Copy, DragDropEffects.None)
    End Function

    ''' <summary>
    ''' The character code the engine's console expects for a key: the control codes of its line
    ''' editing for the editing keys, Ctrl+letter as 1 to 26, otherwise the typed character in the
    ''' current keyboard layout (0 when the key types none).
    ''' </summary>
    Public Function GetAscii(ByVal e As KeyEventArgs) As Short
        Dim lKey As Key = If(e.Key = Key.System, e.SystemKey, e.Key)
        Select Case lKey
            Case Key.Up : Return 16
            Case Key.Down : Return 14
            Case Key.Left : Return 2
            Case Key.Right : Return 6
            Case Key.Home : Return 1
            Case Key.End : Return 5
            Case Key.Delete : Return 127
            Case Key.Back : Return 8
            Case Key.Tab : Return 9
            Case Key.Return : Return 13
        End Select
        If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Then
            If lKey >= Key.A AndAlso lKey <= Key.Z Then Return CShort(lKey - Key.A + 1)
            If lKey = Key.D6 AndAlso Keyboard.Modifiers.HasFlag(ModifierKeys.Shift) Then Return 30
        End If
        Dim lVirtualKey As Integer = KeyInterop.VirtualKeyFromKey(lKey)
        Dim lState(255) As Byte
        NativeMethods.GetKeyboardState(lState)
        Dim lChar As New StringBuilder(2)
        Dim lScanCode As UInteger = NativeMethods.MapVirtualKey(CUInt(lVirtualKey), NativeMethods.MapVirtualKeyMapTypes.MAPVK_VK_TO_VSC)
        If NativeMethods.ToUnicode(lVirtualKey, lScanCode, lState, lChar, lChar.Capacity, 0) = 1 Then
            Return CShort(AscW(lChar(0)))
        End If
        Return 0
    End Function

#End Region

#Region "Window placement"

    ''' <summary>
    ''' The window's position, size and state as XML, to be kept in the settings.
    ''' </summary>
    Public Function GetPlacement(ByVal pWindow As Window) As String
        Dim lPlacement As WINDOWPLACEMENT
        NativeMethods.GetWindowPlacement(New WindowInteropHelper(pWindow).Handle, lPlacement)
        Using lWriter As New StringWriter()
            Dim lSerializer As New XmlSerializer(GetType(WINDOWPLACEMENT))
            lSerializer.Serialize(lWriter, lPlacement)
            Return lWriter.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Puts the window back where GetPlacement found it; an empty or unreadable value changes
    ''' nothing, and a minimized window comes back in its normal state.
    ''' </summary>
    Public Sub SetPlacement(ByVal pWindow As Window, ByVal pPlacementXml As String)
        If String.IsNullOrEmpty(pPlacementXml) Then Return
        Try
            Dim lPlacement As WINDOWPLACEMENT
            Using lReader As New StringReader(pPlacementXml)
                lPlacement = CType(New XmlSerializer(GetType(WINDOWPLACEMENT)).Deserialize(lReader), WINDOWPLACEMENT)
            End Using
            lPlacement.length = Runtime.InteropServices.Marshal.SizeOf(GetType(WINDOWPLACEMENT))
            lPlacement.flags = 0
            If lPlacement.showCmd = NativeMethods.SW_SHOWMINIMIZED Then lPlacement.showCmd = NativeMethods.SW_SHOWNORMAL
            NativeMethods.SetWindowPlacement(New WindowInteropHelper(pWindow).Handle, lPlacement)
        Catch ex As InvalidOperationException
            Application.Logger.Warn("Could not restore the window placement: " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Other"

    ''' <summary>
    ''' Packs folders into zip files (the log package).
    ''' </summary>
    Public Function GetArchiver() As IArchiver
        Return New ZipArchiver()
    End Function

    Private NotInheritable Class ZipArchiver
        Implements IArchiver

        Public Sub CreateFromDirectory(sourceDirectoryName As String, destinationFileName As String) Implements IArchiver.CreateFromDirectory
            If File.Exists(destinationFileName) Then File.Delete(destinationFileName)
            IO.Compression.ZipFile.CreateFromDirectory(sourceDirectoryName, destinationFileName)
        End Sub

        Public Sub ExtractToDirectory(sourceArchiveFileName As String, destinationDirectoryName As String) Implements IArchiver.ExtractToDirectory
            IO.Compression.ZipFile.ExtractToDirectory(sourceArchiveFileName, destinationDirectoryName)
        End Sub
    End Class

    Private ReadOnly mTips() As String = {
        "Double-click on a lab title from the tree on the left to load a lab.",
        "Press Ctrl+Tab in a device console to move to the next open console.",
        "Type ? at a device prompt to list the commands you can enter there.",
        "Press Tab in a device console to complete a partly typed command.",
        "Press Ctrl+Shift+6 and then X to end a telnet session."}
    Private ReadOnly mRandom As New Random()

    Public Function GetRandomTip() As String
        Return mTips(mRandom.Next(mTips.Length))
    End Function

#End Region

End Module
