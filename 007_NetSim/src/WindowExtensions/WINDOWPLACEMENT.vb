' A sequential-layout structure that mirrors the Win32 WINDOWPLACEMENT record, so it can be
' marshalled to native window-placement calls.
Imports System.Runtime.InteropServices

Namespace WindowExtensions

<Serializable(), StructLayout(LayoutKind.Sequential)> _
Public Structure WINDOWPLACEMENT

    Public length As Integer
    Public flags As Integer
    Public showCmd As Integer
    Public minPosition As POINT
    Public maxPosition As POINT
    Public normalPosition As RECT

End Structure
End Namespace
