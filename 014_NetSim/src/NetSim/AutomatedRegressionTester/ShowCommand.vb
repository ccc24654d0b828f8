Namespace NetSim.AutomatedRegressionTester
''' <summary>
''' This is just a simple show command.
''' </summary>
Public Class ShowCommand
    Inherits BaseCommand

    ''' <summary>
    ''' Gets or sets the name of the show command.
    ''' </summary>
    Property Text() As String

    ''' <summary>
    ''' Gets or sets the collection of strings that we expect when the show command is executed.
    ''' </summary>
    Property Matches() As New List(Of MatchPair)

    ''' <summary>
    ''' The number of times to rerun the show in case of bad results.
    ''' </summary>
    Property Retries() As Integer = 3

    ''' <summary>
    ''' The number of seconds to wait for the device begin to converge during the show.
    ''' </summary>
    Property SecondsToConverge() As Integer = 1

    ''' <summary>
    ''' The actual output gathered from the device.
    ''' </summary>
    Property ActualOutput() As New List(Of String)

    ''' <summary>
    ''' A summary of what will be execute.
    ''' </summary>
    ''' <value>The summary.</value>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property Summary As String
        Get
            Return Me.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Returns a <see cref="System.String" /> that represents this instance.
    ''' </summary>
    ''' <returns>A <see cref="System.String" /> that represents this instance.</returns>
    Public Overrides Function ToString() As String

        ' Text is appended straight after "show" with no space, so it must carry its own leading
        ' space. Negated matches are shown in parentheses, and every entry, including the last,
        ' ends with ", ". Text " ip route" with "up" and negated "down" gives "show ip route;
        ' Matches: up, (down), ".
        Dim result As String = String.Format("show{0}; Matches: ", Me.Text)
        For Each match As MatchPair In Me.Matches()
            If match.Negate Then
                result = String.Format("{0}({1}), ", result, match.Text)
            Else
                result = String.Format("{0}{1}, ", result, match.Text)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' The property initializers (empty Matches and ActualOutput, Retries 3, SecondsToConverge 1)
    ''' run in this chain before the public constructors assign their values.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub


    Public Sub New(ByVal deviceID As Integer, ByVal text As String)
        Me.New()
        Me.DeviceID = deviceID
        Me.Text = text
    End Sub

    Public Sub New(ByVal deviceID As Integer, ByVal text As String, ByVal matches As List(Of MatchPair))
        Me.New()
        Me.DeviceID = deviceID
        Me.Text = text
        ' The caller's list replaces the empty default and is kept by reference, so later changes
        ' to it show up in this command.
        Me.Matches = matches
    End Sub

    Public Overrides Function GetCommandExecuter(factory As ICommandExecuterFactory) As ICommandExecuter
        Return factory.GetShowCommandExecuter(Me)
    End Function
End Class

''' <summary>
''' Defines each match pair for a show command. A pair of strings that either must appear or not appear in the output.
''' </summary>
Public Class MatchPair

    ''' <summary>
    ''' Gets or sets the text to match.
    ''' </summary>
    ''' <value>The text.</value>
    Property Text As String

    ''' <summary>
    ''' Gets or sets whether the text must not appear in the output.
    ''' </summary>
    ''' <value><c>true</c> if negated; otherwise, <c>false</c>.</value>
    Property Negate As Boolean

    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property FullText() As String
        Get
            ' Same parenthesised form that ShowCommand.ToString uses for negated matches.
            If Me.Negate Then
                Return String.Format("({0})", Me.Text)
            Else
                Return Me.Text
            End If
        End Get
    End Property

    ''' <summary>
    ''' Leaves Text as Nothing and Negate as False, so the type can be created without arguments, as
    ''' XmlSerializer requires.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal text As String)
        Me.Text = text
        Me.Negate = False
    End Sub

    Public Sub New(ByVal text As String, ByVal isNegated As Boolean)
        Me.Text = text
        Me.Negate = isNegated
    End Sub
End Class
End Namespace
