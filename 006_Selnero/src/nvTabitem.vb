Imports System.Windows.Controls
Imports Selnero.NetworkDesigner.CommandPattern

''' <summary>
''' One tab of a NetMap. Its content is a ScrollViewer holding the Topology, so a topology reaches
''' its tab, and the tab's own undo history, through ParentScrollViewer.Parent.
''' </summary>
Public Class nvTabitem
    Inherits TabItem

    Public m_CommandManager As Invoker = New Invoker

End Class
