' Builds, loads and saves a regression test script as an ordered list of BaseCommand objects. Add,
' insert and edit requests go through ManageCommand, which opens a non-modal RecordCommandView
' bound to a RecordCommandViewModel and hooks a RequestClose handler. When that window closes, the
' handler commits the command to the list if the editor reports it valid, then CloseCommandWindow
' drops the model from the two model-keyed dictionaries. Opening an .artf file sets the lab ID,
' product and list, and saving writes them back. After a Save As, an entry for the script can be
' appended to a chosen mappings XML file.
Imports NetSim.AutomatedRegressionTester.Common
Imports NetSim.Grade
Imports System.Windows.Forms
Imports NetSim.Data
Imports NetSim.Engine
Imports System.IO
Imports NetSim.AutomatedRegressionTester.View
Imports NetSim.AutomatedRegressionTester.Ini
Imports NetSim.AutomatedRegressionTester.Exam

Namespace NetSim.AutomatedRegressionTester.ViewModel
    Public Class RecordScriptViewModel
        Inherits WorkspaceViewModel

#Region "Member"

        Private mIsRecording As Boolean
        Private mSelectedCommand As BaseCommand
        ''' <summary>
        ''' Backs RecordedCommands. On import this collection is replaced by a new one rather than
        ''' cleared, so views must follow the RecordedCommands change notification.
        ''' </summary>
        Private mCommands As New ObjectModel.ObservableCollection(Of BaseCommand)
        ''' <summary>
        ''' Kept as text and converted with CInt each time a command is created, so a non-numeric
        ''' value makes add or insert throw before any window opens.
        ''' </summary>
        Private mDeviceIndex As String = "0"
        ''' <summary>
        ''' Only the most recently opened editor window. Closing goes through mCommandWindows, so
        ''' several editors can be open at once.
        ''' </summary>
        Private mRecordCommandWindow As RecordCommandView
        ''' <summary>
        ''' Maps each open editor model to its window so the RequestClose handler can close the
        ''' right one.
        ''' </summary>
        Private mCommandWindows As New Dictionary(Of RecordCommandViewModel, RecordCommandView)
        ''' <summary>
        ''' Maps each open editor model to the command it was opened with. Edit uses this to find
        ''' the list position to replace.
        ''' </summary>
        Private mEditedCommands As New Dictionary(Of RecordCommandViewModel, BaseCommand)
        ''' <summary>
        ''' Written as the ID of saved scripts and of new mapping entries. Set by the constructor or
        ''' by opening a script file.
        ''' </summary>
        Private mLabGuid As Guid = Nothing
        ''' <summary>
        ''' Insert position used both for direct inserts and when an insert window closes. It must
        ''' be between 0 and the list count or Insert throws.
        ''' </summary>
        Private mSelectedIndex As Integer
        Private mProduct As String
        ''' <summary>
        ''' These three flags are kept mutually exclusive by SelectProduct.
        ''' </summary>
        Private mCCENTIsSelected As Boolean = False
        Private mCCNAIsSelected As Boolean = False
        Private mCCNPIsSelected As Boolean = False
        ''' <summary>
        ''' Holds the full path of the opened script file, not a folder. Save writes back to it
        ''' while that file still exists.
        ''' </summary>
        Private mCurrentDir As String

#End Region

#Region "Constructors"

        ''' <summary>
        ''' All product flags start cleared.
        ''' </summary>
        Public Sub New()
            DisplayName = "Record Test Script"
        End Sub

        Public Sub New(ByVal labGuid As Guid)
            ' Chains to the parameterless constructor so the display name is set as well.
            Me.New()
            mLabGuid = labGuid
            mCCENTIsSelected = False
            mCCNAIsSelected = False
            mCCNPIsSelected = False
        End Sub

#End Region

#Region "Public Events"

        ''' <summary>
        ''' Raised by CloseEditCommand. This class closes nothing itself, so the listener decides
        ''' what closing means.
        ''' </summary>
        Public Event ExitEdit()

#End Region

#Region "Properties"

        Public Property Product() As String
            Get
                Return mProduct
            End Get
            Set(ByVal value As String)
                mProduct = value
                ' Keeps the three product flags in step with the product name. A name matching no
                ' known product leaves the flags as they were.
                SelectProduct(value)
                NotifyPropertyChanged("Product")
            End Set
        End Property

        ''' <summary>
        ''' returns the selected command.
        ''' </summary>
        Public Property SelectedCommand() As BaseCommand
            Get
                Return mSelectedCommand
            End Get
            Set(ByVal value As BaseCommand)
                mSelectedCommand = value
                NotifyPropertyChanged("SelectedCommand")
            End Set
        End Property

        ''' <summary>
        ''' returns the recorded commands.
        ''' </summary>
        Public Property RecordedCommands() As ObjectModel.ObservableCollection(Of BaseCommand)
            Get
                Return mCommands
            End Get
            Private Set(ByVal value As ObjectModel.ObservableCollection(Of BaseCommand))
                ' Raising the change here lets bound views rebind to the new collection that
                ' ImportSript assigns.
                mCommands = value
                NotifyPropertyChanged("RecordedCommands")
            End Set
        End Property

        ''' <summary>
        ''' returns the active device id.
        ''' </summary>
        Public Property DeviceIndex() As String
            Get
                Return mDeviceIndex
            End Get
            Set(ByVal value As String)
                ' Every command created by add or insert takes this device.
                mDeviceIndex = value
                NotifyPropertyChanged("DeviceIndex")
            End Set
        End Property
        Public Property SelectedIndex() As Integer
            Get
                Return mSelectedIndex
            End Get
            Set(ByVal value As Integer)
                ' Inserts read this value when their window closes, not when it opens, so changing
                ' the selection meanwhile moves the insert.
                mSelectedIndex = value
                NotifyPropertyChanged("SelectedIndex")
            End Set
        End Property

        Public Property CCENTIsSelected As Boolean
            Get
                Return mCCENTIsSelected
            End Get
            Set(ByVal value As Boolean)
                mCCENTIsSelected = value
                NotifyPropertyChanged("CCENTIsSelected")
            End Set
        End Property

        Public Property CCNAIsSelected As Boolean
            Get
                Return mCCNAIsSelected
            End Get
            Set(ByVal value As Boolean)
                mCCNAIsSelected = value
                NotifyPropertyChanged("CCNAIsSelected")
            End Set
        End Property

        Public Property CCNPIsSelected As Boolean
            Get
                Return mCCNPIsSelected
            End Get
            Set(ByVal value As Boolean)
                mCCNPIsSelected = value
                NotifyPropertyChanged("CCNPIsSelected")
            End Set
        End Property

#End Region
#Region "Commands"

        ''' <summary>
        ''' Each command is created on its first access and then reused, so every binding gets the
        ''' same ICommand instance.
        ''' </summary>
        Private mOpenCommand, mSetProduct, mCloseCommand, mAddCommand, mInsertCommand, mEditCommand, mDeleteCommand As System.Windows.Input.ICommand
        Private mSaveCommand, mSaveAsCommand As System.Windows.Input.ICommand

        ''' <summary>
        ''' closes the command view and the window
        ''' </summary>
        Public ReadOnly Property CloseEditCommand() As System.Windows.Input.ICommand
            Get
                If mCloseCommand Is Nothing Then
                    mCloseCommand = New CommandBase( _
                        AddressOf ExecuteCloseCommand _
                    )
                End If
                Return mCloseCommand
            End Get
        End Property

        Private Sub ExecuteCloseCommand(ByVal parameters As Object)
            RaiseEvent ExitEdit()
        End Sub

        Public ReadOnly Property OpenCommand() As System.Windows.Input.ICommand
            Get
                If mOpenCommand Is Nothing Then
                    mOpenCommand = New CommandBase( _
                        AddressOf ExecuteOpenCommand, _
                        AddressOf CanExecuteOpenCommand _
                    )
                End If
                Return mOpenCommand
            End Get
        End Property

        ''' <summary>
        ''' Reads the whole script, remembers its path for Save, adopts its lab ID and product, and
        ''' then replaces the command list. Cancelling the dialog changes nothing.
        ''' </summary>
        Private Sub ExecuteOpenCommand(ByVal parameters As Object)
            Dim ofd As New OpenFileDialog()
            ofd.Filter = "Automated Regression Test File (.artf)|*.artf"
            If ofd.ShowDialog() = DialogResult.OK Then
                Dim RegressionSerializer As New SimpleSerializer(Of TestScript)
                Dim testScript As TestScript = RegressionSerializer.ReadFile(ofd.FileName)
                Me.mCurrentDir = ofd.FileName
                mLabGuid = testScript.ID
                Me.Product = testScript.ProductID
                Me.SelectProduct(testScript.ProductID)
                ' Clears the selection and swaps in a new list holding the file's commands.
                ImportSript(testScript)
            End If
        End Sub

        Private Function CanExecuteOpenCommand(ByVal parameters As Object) As Boolean
            Return Not mIsRecording
        End Function

        ''' <summary>
        ''' Adds a command object to the end of the recorded commands.
        ''' </summary>
        Public ReadOnly Property AddCommand() As System.Windows.Input.ICommand
            Get
                If mAddCommand Is Nothing Then
                    mAddCommand = New CommandBase( _
                        AddressOf ExecuteAddCommand)
                End If
                Return mAddCommand
            End Get
        End Property

        Public ReadOnly Property InsertCommand() As System.Windows.Input.ICommand
            Get
                If mInsertCommand Is Nothing Then
                    mInsertCommand = New CommandBase( _
                        AddressOf ExecuteInsertCommand)
                End If
                Return mInsertCommand
            End Get
        End Property

        ''' <summary>
        ''' Sets the product
        ''' </summary>
        Public ReadOnly Property SetProduct() As System.Windows.Input.ICommand
            Get
                If mSetProduct Is Nothing Then
                    mSetProduct = New CommandBase(AddressOf ExecuteSetProduct)
                End If
                Return mSetProduct
            End Get
        End Property

        Private Sub ExecuteSetProduct(ByVal parameters As Object)
            ' A non-string parameter gives Nothing. SelectProduct then matches no case, so the
            ' flags stay unchanged.
            Me.Product = TryCast(parameters, String)
        End Sub

        ''' <summary>
        ''' Maps the parameter string to a new, mostly empty command for the current device.
        ''' Matching is exact and case-sensitive, and "Traceroute" and "tracert" are different
        ''' command types. A null or non-string parameter does nothing, and an unknown name throws
        ''' ArgumentException.
        ''' </summary>
        Private Sub ExecuteAddCommand(ByVal parameters As Object)
            Dim commandType As String = TryCast(parameters, String)
            If commandType IsNot Nothing Then
                Dim command As BaseCommand
                Select Case commandType
                    Case "Simple"
                        command = New SimpleCommand(CInt(DeviceIndex))
                    Case "Show"
                        command = New ShowCommand(CInt(DeviceIndex), "")
                    Case "Ping"
                        command = New PingCommand(CInt(DeviceIndex))
                    Case "Traceroute"
                        command = New TracerouteCommand(CInt(DeviceIndex), "", Nothing)
                    Case "Pause"
                        command = New PauseCommand(CInt(DeviceIndex))
                    Case "Ipconfig"
                        command = New IpconfigCommand(CInt(DeviceIndex), "")
                    Case "CtrlShift6X"
                        command = New CtrlShift6XCommand(CInt(DeviceIndex), "")
                    Case "Note"
                        command = New NoteCommand(CInt(DeviceIndex), "")
                    Case "tracert"
                        command = New TracertCommand(CInt(DeviceIndex), "", Nothing)
                    Case "DelayedDebug"
                        ' The two debug commands are built with no arguments, and their device is
                        ' set afterwards.
                        Dim delayed As New DelayedDebugCommand
                        delayed.DeviceID = CInt(Me.DeviceIndex)
                        command = delayed
                    Case "InstantDebug"
                        Dim insta As New InstantDebugCommand
                        insta.DeviceID = CInt(Me.DeviceIndex)
                        command = insta
                    Case Else
                        Throw New ArgumentException("Command type is not recognized.")
                End Select
                ' skipWindow is False, so an editor window always opens, and the list only changes
                ' if that window closes with a valid command.
                AddNewCommand(command, False)
            End If
        End Sub


        ''' <summary>
        ''' Builds the same commands as ExecuteAddCommand, but the result is inserted at
        ''' SelectedIndex once its editor window closes.
        ''' </summary>
        Private Sub ExecuteInsertCommand(ByVal parameters As Object)
            Dim commandType As String = TryCast(parameters, String)
            If commandType IsNot Nothing Then
                Dim command As BaseCommand
                Select Case commandType
                    Case "Simple"
                        command = New SimpleCommand(CInt(DeviceIndex))
                    Case "Show"
                        command = New ShowCommand(CInt(DeviceIndex), "")
                    Case "Ping"
                        command = New PingCommand(CInt(DeviceIndex))
                    Case "Traceroute"
                        command = New TracerouteCommand(CInt(DeviceIndex), "", Nothing)
                    Case "Pause"
                        command = New PauseCommand(CInt(DeviceIndex))
                    Case "Ipconfig"
                        command = New IpconfigCommand(CInt(DeviceIndex), "")
                    Case "CtrlShift6X"
                        command = New CtrlShift6XCommand(CInt(DeviceIndex), "")
                    Case "Note"
                        command = New NoteCommand(CInt(DeviceIndex), "")
                    Case "tracert"
                        command = New TracertCommand(CInt(DeviceIndex), "", Nothing)
                    Case "DelayedDebug"
                        Dim delayed As New DelayedDebugCommand
                        delayed.DeviceID = CInt(Me.DeviceIndex)
                        command = delayed
                    Case "InstantDebug"
                        Dim insta As New InstantDebugCommand
                        insta.DeviceID = CInt(Me.DeviceIndex)
                        command = insta
                    Case Else
                        Throw New ArgumentException("Command type is not recognized.")
                End Select
                InsertNewCommand(command, False)
            End If
        End Sub

        ''' <summary>
        ''' provides an edit function on the selected command.
        ''' </summary>
        Public ReadOnly Property EditCommand() As System.Windows.Input.ICommand
            Get
                If mEditCommand Is Nothing Then
                    mEditCommand = New CommandBase( _
                        AddressOf ExecuteEditCommand, _
                        AddressOf CanExecuteEditCommand _
                    )
                End If
                Return mEditCommand
            End Get
        End Property

        Private Sub ExecuteEditCommand(ByVal parameters As Object)
            ' The selected command stays in the list while its editor is open. It is replaced only
            ' when the window closes with a valid result.
            ManageCommand(mSelectedCommand, AddressOf EditCommandWindowRequestClose)
        End Sub

        Private Function CanExecuteEditCommand(ByVal parameters As Object) As Boolean
            Return Not mSelectedCommand Is Nothing
        End Function

        ''' <summary>
        ''' Deletes the currently selected command
        ''' </summary>
        Public ReadOnly Property DeleteCommand() As System.Windows.Input.ICommand
            Get
                If mDeleteCommand Is Nothing Then
                    mDeleteCommand = New CommandBase( _
                        AddressOf ExecuteDeleteCommand, _
                        AddressOf CanExecuteDeleteCommand _
                    )
                End If
                Return mDeleteCommand
            End Get
        End Property

        ''' <summary>
        ''' Remove takes out the first list entry equal to the selected command, and nothing happens
        ''' when there is no selection.
        ''' </summary>
        Private Sub ExecuteDeleteCommand(ByVal parameters As Object)
            If mSelectedCommand IsNot Nothing Then
                mCommands.Remove(mSelectedCommand)
                mSelectedCommand = Nothing
            End If
        End Sub

        Private Function CanExecuteDeleteCommand(ByVal parameters As Object) As Boolean
            Return Not mSelectedCommand Is Nothing
        End Function

        ' Saves the selected file
        Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
            Get
                If mSaveCommand Is Nothing Then
                    mSaveCommand = New CommandBase( _
                        AddressOf ExecuteSaveCommand)
                End If
                Return mSaveCommand
            End Get
        End Property

        ''' <summary>
        ''' File.Exists returns False for an unset path, so a script that was never opened, or whose
        ''' file was deleted, falls back to the save dialog. Cancelling that dialog writes nothing.
        ''' </summary>
        Private Sub ExecuteSaveCommand(ByVal parameters As Object)
            If IO.File.Exists(mCurrentDir) Then
                WriteScriptToFile(mCurrentDir)
            Else
                Dim sfd As New SaveFileDialog()
                sfd.Filter = "Automated Regression Test File (.artf)|*.artf"
                If sfd.ShowDialog() = DialogResult.OK Then
                    WriteScriptToFile(sfd.FileName)
                End If
            End If
        End Sub

        ' Saves the script under a new file name
        Public ReadOnly Property SaveAsCommand() As System.Windows.Input.ICommand
            Get
                If mSaveAsCommand Is Nothing Then
                    mSaveAsCommand = New CommandBase( _
                        AddressOf ExecuteSaveAsCommand)
                End If
                Return mSaveAsCommand
            End Get
        End Property

        ''' <summary>
        ''' After the file is written, the parameter picks which mappings file to extend: "ExSim" or
        ''' "Standalone". Any other value, or no string, only saves the script.
        ''' </summary>
        Private Sub ExecuteSaveAsCommand(ByVal parameters As Object)
            Dim sfd As New SaveFileDialog()
            Dim launchedBy As String = TryCast(parameters, String)
            sfd.Filter = "Automated Regression Test File (.artf)|*.artf"
            If sfd.ShowDialog() = DialogResult.OK Then
                WriteScriptToFile(sfd.FileName)
                If launchedBy = "ExSim" Then
                    UpdateNsxMappingsFile(sfd.FileName)
                ElseIf launchedBy = "Standalone" Then
                    UpdateStandaloneMappingsFile(sfd.FileName)
                End If
            End If
        End Sub

#End Region

#Region "Methods"
        ''' <summary>
        ''' Appends a LabMapping for the saved script to a user-chosen XML list. Paths are relative
        ''' to the folder holding the script. For example, a script saved as ...\Lab7\test.artf
        ''' gives Path "Lab7", CompletedPath "Lab7\Completed.nwc" and TopologyPath "Lab7\" plus the
        ''' topology file name. The list is appended to without looking for an entry with the same
        ''' ID. Cancelling the dialog changes nothing.
        ''' </summary>
        Private Sub UpdateStandaloneMappingsFile(ByVal fileName As String)
            Dim dlg2 As New OpenFileDialog
            Dim labMapping As LabMapping
            Dim newList As List(Of LabMapping)
            Dim resourceUpdate As SimpleSerializer(Of List(Of LabMapping))

            MessageBox.Show("Select the Stand Alone Mappings xml file to update on the next screen.", "Update Mappings", MessageBoxButtons.OK)

            dlg2.Title = "Select NetSim Stand Alone Mappings File"
            ' Starts the dialog in the folder the script was just saved to, where the mappings
            ' file is assumed to be found.
            dlg2.InitialDirectory = System.IO.Path.GetDirectoryName(fileName)


            If dlg2.ShowDialog() = DialogResult.OK Then
                resourceUpdate = New SimpleSerializer(Of List(Of LabMapping))
                newList = resourceUpdate.ReadFile(dlg2.FileName)

                ' create a new LabMapping for the saved script
                labMapping = New LabMapping
                ' Directory.GetParent(...).Name gives only the folder's own name, not its full
                ' path.
                labMapping.Path = System.IO.Directory.GetParent(fileName).Name
                labMapping.CompletedPath = System.IO.Path.Combine(System.IO.Directory.GetParent(fileName).Name, "Completed.nwc")
                labMapping.LoadingPath = System.IO.Path.Combine(System.IO.Directory.GetParent(fileName).Name, "Loading.nwc")
                labMapping.TopologyPath = System.IO.Path.Combine(System.IO.Directory.GetParent(fileName).Name, ReturnTopology(System.IO.Path.GetDirectoryName(fileName)))
                labMapping.ID = Me.mLabGuid
                ' Counted from the same folder as the script, so the folder must already hold the
                ' lab's device files.
                labMapping.DeviceCount = GetDeviceCount(System.IO.Path.GetDirectoryName(fileName))

                ' add the mapping to the resource file
                newList.Add(labMapping)
                resourceUpdate.WriteFile(dlg2.FileName, newList, True)
            End If

        End Sub
        ''' <summary>
        ''' Finds the first .top file in the directory
        ''' </summary>
        Private Function ReturnTopology(ByVal pDirectoryPath As String) As String

            Dim fileList As String() = Directory.GetFiles(pDirectoryPath)

            For Each strFileName As String In fileList
                Dim ext = Path.GetExtension(strFileName)
                If ext = ".top" Then
                    Return Path.GetFileName(strFileName)
                End If
            Next

            Return "default.top"
        End Function
        ''' <summary>
        ''' Counts files whose extension is exactly ".rtr" and whose name starts with "Completed".
        ''' For example, Completed1.rtr, Completed2.rtr and Loading1.rtr give 2. A folder with no
        ''' match gives 0.
        ''' </summary>
        Private Function GetDeviceCount(ByVal directoryPath As String) As Integer
            Dim counter As Integer

            Dim fileList As String() = Directory.GetFiles(directoryPath)
            For Each strFileName As String In fileList
                Dim ext = Path.GetExtension(strFileName)
                Dim fileNameOnly = Path.GetFileName(strFileName)
                If ext = ".rtr" AndAlso fileNameOnly.StartsWith("Completed") Then
                    counter += 1
                End If
            Next
            Return counter
        End Function
        ''' <summary>
        ''' Uses two dialogs: first the NetSim X mappings file, then the Setup.ini for the question.
        ''' If either dialog is cancelled, nothing is written, even though the mappings list may
        ''' already have been read.
        ''' </summary>
        Private Sub UpdateNsxMappingsFile(ByVal fileName As String)
            Dim dlg As New OpenFileDialog
            Dim resourceUpdate As SimpleSerializer(Of List(Of NetSimXVO))
            Dim newList As List(Of NetSimXVO)
            Dim examSetup As IniFile
            Dim questionMapping As NetSimXVO

            MessageBox.Show("Select the NetSim X Mappings xml file to update on the next screen.", "Update Mappings", MessageBoxButtons.OK)
            dlg.Title = "Select NetSim X Mappings File"
            dlg.InitialDirectory = System.IO.Path.GetDirectoryName(fileName)
            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                resourceUpdate = New SimpleSerializer(Of List(Of NetSimXVO))
                newList = resourceUpdate.ReadFile(dlg.FileName)

                ' get setup file path
                MessageBox.Show("Select the Setup.ini file associated with this test script on the next screen.", "Update Mappings", MessageBoxButtons.OK)
                Dim dlg2 As New OpenFileDialog
                If dlg2.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                    ' read setup file
                    examSetup = New IniFile(dlg2.FileName)
                    ' create a new question mapping for the saved script
                    questionMapping = New NetSimXVO
                    questionMapping.ID = Me.mLabGuid
                    questionMapping.NetSimProductSku = "NA"
                    ' Reads the QuestionID key from the [Setup] section of the chosen ini file.
                    questionMapping.QuestionID = examSetup.IniReadValue("Setup", "QuestionID")
                    ' Takes the name of the folder two levels above the ini file. For example,
                    ' ...\EXAM1\Q5\Setup.ini gives "EXAM1".
                    questionMapping.ExsimExamSku = System.IO.Directory.GetParent(dlg2.FileName).Parent.Name
                    ' Stores only the script's file name, not its folder.
                    questionMapping.TestScriptName = System.IO.Path.GetFileName(fileName)

                    ' add the mapping to the resource file
                    newList.Add(questionMapping)
                    resourceUpdate.WriteFile(dlg.FileName, newList, True)
                End If


            End If


        End Sub

        ''' <summary>
        ''' Clears the selection first so it cannot point into the old list, then fills a fresh
        ''' collection in the script's order.
        ''' </summary>
        Private Sub ImportSript(ByVal script As ITestScript)
            SelectedCommand = Nothing
            RecordedCommands = New ObjectModel.ObservableCollection(Of BaseCommand)
            For Each command As BaseCommand In script.Tests
                RecordedCommands.Add(command)
            Next

        End Sub

        ''' <summary>
        ''' Builds a new TestScript from the current ID, product and commands, adding them by
        ''' reference in list order. Recorded is stamped with the local time on every save, so
        ''' re-saving an opened script updates it. The file at fileName is replaced with the
        ''' serialized script.
        ''' </summary>
        Private Sub WriteScriptToFile(ByVal fileName As String)
            Dim regressionSerializer As New SimpleSerializer(Of TestScript)
            Dim testScript As New TestScript
            testScript.ID = mLabGuid
            testScript.ProductID = Me.Product
            testScript.Recorded = DateTime.Now
            For Each command As BaseCommand In mCommands
                testScript.Tests.Add(command)
            Next
            regressionSerializer.WriteFile(fileName, testScript, True)
        End Sub

        ''' <summary>
        ''' Only "CCENT", "CCNA" and "CCNP" are handled, and each sets exactly one flag. Any other
        ''' value, including Nothing, has no Case Else, so the previous flags are kept.
        ''' </summary>
        Private Sub SelectProduct(ByVal product As String)
            Select Case product
                Case "CCENT"
                    CCENTIsSelected = True
                    CCNAIsSelected = False
                    CCNPIsSelected = False


                Case "CCNA"
                    CCENTIsSelected = False
                    CCNAIsSelected = True
                    CCNPIsSelected = False


                Case "CCNP"
                    CCENTIsSelected = False
                    CCNAIsSelected = False
                    CCNPIsSelected = True
            End Select
        End Sub

        ''' <summary>
        ''' Handles close for windows opened by AddNewCommand. The editor's record is appended only
        ''' when it is valid, so an invalid close discards it.
        ''' </summary>
        Private Sub AddCommandWindowRequestClose(ByVal sender As Object, ByVal e As EventArgs)
            Dim model As RecordCommandViewModel = DirectCast(sender, RecordCommandViewModel)
            If model.IsValidCommand() Then
                mCommands.Add(model.GetCommandRecord())
            End If
            ' This closes the window ManageCommand opened for this model, and it runs even when the
            ' command is invalid.
            CloseCommandWindow(model)
            ' Unhooks the handler so this model cannot trigger a second add.
            RemoveHandler model.RequestClose, AddressOf AddCommandWindowRequestClose
        End Sub

        ''' <summary>
        ''' Inserts at the SelectedIndex current when the window closes. An index outside 0 to Count
        ''' makes Insert throw before the window is closed.
        ''' </summary>
        Private Sub InsertCommandWindowRequestClose(ByVal sender As Object, ByVal e As EventArgs)
            Dim model As RecordCommandViewModel = DirectCast(sender, RecordCommandViewModel)
            If model.IsValidCommand() Then
                mCommands.Insert(Me.SelectedIndex, model.GetCommandRecord())
            End If
            CloseCommandWindow(model)
            RemoveHandler model.RequestClose, AddressOf InsertCommandWindowRequestClose
        End Sub

        ''' <summary>
        ''' Swaps the command that ManageCommand stored for this model with the edited record,
        ''' keeping its position.
        ''' </summary>
        Private Sub EditCommandWindowRequestClose(ByVal sender As Object, ByVal e As EventArgs)
            Dim model As RecordCommandViewModel = DirectCast(sender, RecordCommandViewModel)
            ' The index is taken before the list changes, so RemoveAt followed by Insert puts the
            ' edited command back in the same position. If the edited command is no longer in
            ' the list, IndexOf returns -1 and RemoveAt throws.
            Dim index As Integer = mCommands.IndexOf(mEditedCommands(model))
            If model.IsValidCommand() Then
                mCommands.RemoveAt(index)
                mCommands.Insert(index, model.GetCommandRecord())
            End If
            CloseCommandWindow(model)
            RemoveHandler model.RequestClose, AddressOf EditCommandWindowRequestClose
        End Sub

        ''' <summary>
        ''' The window is closed before the dictionary entries are removed, because the model is the
        ''' only key to find it. An unknown model throws KeyNotFoundException.
        ''' </summary>
        Private Sub CloseCommandWindow(ByVal model As RecordCommandViewModel)
            mCommandWindows(model).Close()
            mCommandWindows.Remove(model)
            mEditedCommands.Remove(model)
        End Sub

        ''' <summary>
        ''' Determines and calls the appropriate window for this command.
        ''' </summary>
        Private Sub ManageCommand(ByVal command As BaseCommand, ByVal handle As EventHandler)
            ' The factory picks a recorder for the command's type, and the editor model works
            ' through that recorder.
            Dim recorder As ICommandRecorder = CommandRecorderFactory.GetCommandRecorder(command)
            Dim model As New RecordCommandViewModel(recorder)
            Me.mRecordCommandWindow = New RecordCommandView
            mRecordCommandWindow.DataContext = model
            mCommandWindows(model) = mRecordCommandWindow
            ' Stored for every mode, though only the edit handler reads it back.
            mEditedCommands(model) = command
            AddHandler model.RequestClose, handle
            ' Show is non-modal, so this returns at once, and the result arrives later through the
            ' RequestClose handler passed in.
            mRecordCommandWindow.Show()
        End Sub

        ''' <summary>
        ''' skipWindow bypasses the editor only for a SimpleCommand, which is appended as is. Any
        ''' other type opens an editor even when skipWindow is True.
        ''' </summary>
        Public Sub AddNewCommand(ByVal command As BaseCommand, Optional ByVal skipWindow As Boolean = False)
            If skipWindow AndAlso TypeOf command Is SimpleCommand Then
                mCommands.Add(command)
            Else
                ManageCommand(command, AddressOf AddCommandWindowRequestClose)
            End If
        End Sub

        ''' <summary>
        ''' Same rule as AddNewCommand, but a skipped SimpleCommand goes in directly at
        ''' SelectedIndex.
        ''' </summary>
        Public Sub InsertNewCommand(ByVal command As BaseCommand, Optional ByVal skipWindow As Boolean = False)
            If skipWindow AndAlso TypeOf command Is SimpleCommand Then
                mCommands.Insert(Me.SelectedIndex, command)
            Else
                ManageCommand(command, AddressOf InsertCommandWindowRequestClose)
            End If
        End Sub

#End Region

    End Class
End Namespace
