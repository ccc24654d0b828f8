#Region "Namespaces"
Imports System.ComponentModel
Imports System.IO.Directory
Imports System.IO.Path
Imports System.Windows
Imports nsEngine
#End Region

Partial Class SelneroTextEditor

#Region "Events"
	''' <summary>
	''' Event raised when the user wants to refresh the configuration content and change focus
	''' to this window.
	''' </summary>
	Public Event RefreshContent(ByVal sender As SelneroTextEditor)

	''' <summary>
	''' Event raised when the user closes the editor.
	''' </summary>
	Public Event WindowClosing(ByVal sender As SelneroTextEditor)
	Public Event SaveContent(ByVal sender As SelneroTextEditor)
#End Region

#Region "Member Variables"
	Private mOriginalContents As String
	Private mFileName As String
	Private mDeviceIndex As Integer
	Private mHasClosedExecuted As Boolean
#End Region

#Region "Public Properties"
	''' <summary>
	''' Gets the file contents.
	''' </summary>
	Public ReadOnly Property FileContents As String
		Get
			Return Editor.Text
		End Get
	End Property

	''' <summary>
	''' Gets the name of the file currently being edited.
	''' </summary>
	Public ReadOnly Property FileName As String
		Get
			Return mFileName
		End Get
	End Property

	''' <summary>
	''' Gets the device index.
	''' </summary>
	Public ReadOnly Property DeviceIndex As Integer
		Get
			Return mDeviceIndex
		End Get
	End Property
#End Region

#Region "Public Constructors"
	Public Sub New(ByVal pFileName As String, ByVal pFileContents As String, ByVal pDeviceIndex As Integer)
		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		mFileName = pFileName
		mDeviceIndex = pDeviceIndex
		' This is the baseline for the unsaved-changes check on close. Save and Refresh both reset
		' it.
		mOriginalContents = pFileContents
		Title = String.Format("{0} - Selnero Text Editor", pFileName)
		Editor.Text = pFileContents
	End Sub
#End Region

#Region "Public Methods"
	''' <summary>
	''' Refreshes the editor to display the updated contents.
	''' </summary>
	''' <param name="pContents"></param>
	Public Sub RefreshContents(pContents As String)
		' The text and the baseline are replaced together, so closing right after a refresh does
		' not prompt, even if edits were overwritten.
		mOriginalContents = pContents
		Editor.Text = pContents
	End Sub
#End Region

#Region "Commands"

	Private mSaveCommand As System.Windows.Input.ICommand
	Public ReadOnly Property SaveCommand() As System.Windows.Input.ICommand
		Get
			If mSaveCommand Is Nothing Then
				' Commands are created lazily and cached, so every binding gets the same instance.
				mSaveCommand = New CommandBase(AddressOf SaveExecuted)
			End If

			Return mSaveCommand
		End Get
	End Property

	Private mRefreshCommand As System.Windows.Input.ICommand
	Public ReadOnly Property RefreshCommand() As System.Windows.Input.ICommand
		Get
			If mRefreshCommand Is Nothing Then
				mRefreshCommand = New CommandBase(AddressOf RefreshExecuted)
			End If

			Return mRefreshCommand
		End Get
	End Property

	Private mCloseCommand As System.Windows.Input.ICommand
	Public ReadOnly Property CloseCommand() As System.Windows.Input.ICommand
		Get
			If mCloseCommand Is Nothing Then
				mCloseCommand = New CommandBase(AddressOf CloseExecuted)
			End If

			Return mCloseCommand
		End Get
	End Property

#End Region

#Region "Private Methods"
	''' <summary>
	''' Occurs when the user wants to save the file contents.
	''' </summary>
	Private Sub SaveExecuted()
		' The baseline is set before SaveContent is raised, whatever the handler does. A later
		' close will not prompt for this text.
		mOriginalContents = Editor.Text
		RaiseEvent SaveContent(Me)
	End Sub

	''' <summary>
	''' Occurs when the user wants to close the editor.
	''' </summary>
	Private Sub CloseExecuted()
		Me.Close()
	End Sub

	''' <summary>
	''' Occurs when the user wants to refresh the configuration contents.
	''' </summary>
	Private Sub RefreshExecuted()
		RaiseEvent RefreshContent(Me)
	End Sub
#End Region

#Region "Event Handlers"

	Private Sub SelneroTextEditor_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
		Dim shouldCancel As Boolean = False
		' Compares the whole text with the baseline. Any difference, even whitespace, triggers the
		' prompt, and equal text closes without asking.
		If Not mOriginalContents = Editor.Text Then
			If NetSimMessageBox.Show(Me, String.Format("Are you sure you want to close {0}? You will lose any unsaved changes.", mFileName), "Selnero Text Editor", MessageBoxButton.OKCancel, MessageBoxImage.Exclamation) = MessageBoxResult.Cancel Then
				shouldCancel = True
			End If
		End If

		If shouldCancel Then
			' Cancelling keeps the window open and skips WindowClosing, so listeners only hear
			' about closes that go through.
			e.Cancel = True
		Else
			' Raise the WindowClosing event.
			RaiseEvent WindowClosing(Me)
		End If
	End Sub
#End Region

End Class
