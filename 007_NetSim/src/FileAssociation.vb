Imports Microsoft.Win32
Imports System.Runtime.InteropServices

''' <summary>
''' Registers a file type for the current user (HKCU\Software\Classes): the extension with its
''' content type, and the type's name, icon and shell commands.
''' </summary>
Public Class FileAssociation

    Public Property Extension As String
    Public Property ContentType As String
    Public Property FullName As String
    Public Property ProperName As String
    Public Property IconPath As String

    Private ReadOnly mCommands As New Dictionary(Of String, String)

    ''' <summary>
    ''' A shell verb (such as "open") and the command line it runs.
    ''' </summary>
    Public Sub AddCommand(ByVal pVerb As String, ByVal pCommandLine As String)
        mCommands(pVerb) = pCommandLine
    End Sub

    Public Sub Create()
        Dim lProgId As String = ProperName.Replace(" ", "")
        Using lClasses As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Classes")
            Using lExtension As RegistryKey = lClasses.CreateSubKey("." & Extension.TrimStart("."c))
                lExtension.SetValue("", lProgId)
                lExtension.SetValue("Content Type", ContentType)
            End Using
            Using lType As RegistryKey = lClasses.CreateSubKey(lProgId)
                lType.SetValue("", FullName)
                Using lIcon As RegistryKey = lType.CreateSubKey("DefaultIcon")
                    lIcon.SetValue("", IconPath)
                End Using
                For Each lCommand In mCommands
                    Using lKey As RegistryKey = lType.CreateSubKey("shell\" & lCommand.Key & "\command")
                        lKey.SetValue("", lCommand.Value)
                    End Using
                Next
            End Using
        End Using
    End Sub

    <DllImport("shell32.dll")>
    Private Shared Sub SHChangeNotify(ByVal wEventId As Integer, ByVal uFlags As Integer, ByVal dwItem1 As IntPtr, ByVal dwItem2 As IntPtr)
    End Sub

    ''' <summary>
    ''' Tells Explorer that file associations changed, so it picks up the new icons and commands.
    ''' </summary>
    Public Shared Sub NotifyExplorerShellChanged()
        Const SHCNE_ASSOCCHANGED As Integer = &H8000000
        Const SHCNF_IDLIST As Integer = 0
        SHChangeNotify(SHCNE_ASSOCCHANGED, SHCNF_IDLIST, IntPtr.Zero, IntPtr.Zero)
    End Sub

End Class
