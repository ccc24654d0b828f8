#Region "Imports"

#End Region 'Imports

Partial Public Class LiveDebugWindow

#Region "Instance Methods"

#Region "Public"

#Region "Print(pMessage as String)"

    Public Sub Print(pMessage As String)
        ' Each message is prefixed with CR+LF, so the text starts with an empty first line.
        DebugOut.Text &= ControlChars.CrLf & pMessage

        ' LineCount is -1 before layout, so this guard keeps ScrollToLine from receiving a
        ' negative index.
        If DebugOut.LineCount > 0 Then
            DebugOut.ScrollToLine(DebugOut.LineCount - 1)
        End If
    End Sub 'Print(pMessage as String)

#End Region 'Print(pMessage as String)

#End Region 'Public

#End Region 'Instance Methods

#Region "Constructor"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region 'Constructor

End Class
