Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A view model for one match pair of a command. It edits a copy, so the pair passed in stays
    ''' untouched.
    ''' </summary>
    Public Class ShowMatchViewModel
        Inherits ViewModelBase
        Implements IMatchProvider

#Region "Member Variables"

        Private mText As String
        Private mNegate As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' The text (a regular expression) to look for in the output.
        ''' </summary>
        Public Property Text() As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                mText = value
                NotifyPropertyChanged("Text")
                NotifyPropertyChanged("MatchString")
            End Set
        End Property

        ''' <summary>
        ''' True when the text must not appear in the output.
        ''' </summary>
        Public Property Negate() As Boolean
            Get
                Return mNegate
            End Get
            Set(ByVal value As Boolean)
                mNegate = value
                NotifyPropertyChanged("Negate")
                NotifyPropertyChanged("MatchString")
            End Set
        End Property

        ''' <summary>
        ''' The match as listed, a negated one in parentheses.
        ''' </summary>
        Public ReadOnly Property MatchString As String Implements IMatchProvider.MatchString
            Get
                Return GetMatch().FullText
            End Get
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal pMatch As MatchPair)
            mText = pMatch.Text
            mNegate = pMatch.Negate
        End Sub

#End Region

#Region "Methods"

        Public Function GetMatch() As MatchPair Implements IMatchProvider.GetMatch
            Return New MatchPair(mText, mNegate)
        End Function

#End Region

    End Class
End Namespace
