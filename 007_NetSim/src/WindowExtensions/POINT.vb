Imports System.Runtime.InteropServices

Namespace WindowExtensions

''' <summary>
''' A point in screen coordinates, as WINDOWPLACEMENT holds it. Do not reorder the fields.
''' </summary>
<Serializable(), StructLayout(LayoutKind.Sequential)> _
Public Structure POINT

    Public X As Integer
    Public Y As Integer

End Structure

''' <summary>
''' A rectangle in screen coordinates, as WINDOWPLACEMENT holds it. Do not reorder the fields.
''' </summary>
<Serializable(), StructLayout(LayoutKind.Sequential)> _
Public Structure RECT

    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer

End Structure
End Namespace
