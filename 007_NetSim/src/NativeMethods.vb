' Declares User32 entry points for translating keys into characters and for reading and restoring
' window placement, along with the constants and enum those calls take.
Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' Holds Win32 keyboard and window placement imports. The private constructor keeps the class from being instantiated.
''' </summary>
Friend NotInheritable Class NativeMethods

    ''' <summary>
    ''' lpChar receives the translated text and byvalbuffsize gives its capacity. lpKeyState is a
    ''' 256-byte key-state array such as GetKeyboardState fills.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="ToUnicode", CharSet:=CharSet.Unicode)>
    Public Shared Function ToUnicode(ByVal uVirtKey As Integer, ByVal uScanCode As UInteger, ByVal lpKeyState As Byte(), ByVal lpChar As StringBuilder, ByVal byvalbuffsize As Integer, ByVal uFlags As Integer) As Integer
    End Function

    ''' <summary>
    ''' SetLastError lets callers read the failure code with Marshal.GetLastWin32Error after a False
    ''' return.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="GetKeyboardState", SetLastError:=True)>
    Public Shared Function GetKeyboardState(ByVal keyState As Byte()) As Boolean
    End Function

    <DllImport("User32.dll", EntryPoint:="MapVirtualKey", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function MapVirtualKey(ByVal uCode As UInteger, ByVal uMapType As MapVirtualKeyMapTypes) As UInteger
    End Function

    ''' <summary>
    ''' ByRef lets Windows write the placement back into the caller's structure.
    ''' </summary>
    <DllImport("User32.dll", EntryPoint:="GetWindowPlacement")>
    Public Shared Function GetWindowPlacement(ByVal hWnd As IntPtr, ByRef lpwndpl As WindowExtensions.WINDOWPLACEMENT) As Boolean
    End Function

    <DllImport("User32.dll", EntryPoint:="SetWindowPlacement")>
    Public Shared Function SetWindowPlacement(ByVal hWnd As IntPtr, ByRef lpwndpl As WindowExtensions.WINDOWPLACEMENT) As Boolean
    End Function

    ''' <summary>
    ''' Show-state values for the show-command field of the placement structure.
    ''' </summary>
    Public Const SW_SHOWNORMAL As Integer = 1
    Public Const SW_SHOWMINIMIZED As Integer = 2

    Private Sub New()
    End Sub

    Public Enum MapVirtualKeyMapTypes As UInteger
        MAPVK_VK_TO_VSC = 0UI
        MAPVK_VSC_TO_VK = 1UI
        MAPVK_VK_TO_CHAR = 2UI
        MAPVK_VSC_TO_VK_EX = 3UI
        MAPVK_VK_TO_VSC_EX = 4UI
    End Enum

End Class
