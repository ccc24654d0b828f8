Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A tester command which can be repeatedly executed/retied for failures in simulation such as ping command.
    ''' </summary>
    Public MustInherit Class RecordRepeatableCommandViewModel
        Inherits ViewModelBase

#Region "Member Variables"

        ''' <summary>
        ''' A collection of retry attempt values.
        ''' </summary>
        Private mPossibleRetryAttempts As List(Of String)
        ''' <summary>
        ''' Retries attempted.
        ''' </summary>
        Private mRetryAttempts As String
        ''' <summary>
        ''' Amount of time before failure in real time seconds.
        ''' </summary>
        Private mSecondsToConverge As String

#End Region

#Region "Properties"

        ''' <summary>
        ''' A collection of retry attempt values.
        ''' </summary>
        Public ReadOnly Property PossibleRetryAttempts() As List(Of String)
            Get
                Return mPossibleRetryAttempts
            End Get
        End Property

        ''' <summary>
        ''' The number of retries the command will make before failure.
        ''' </summary>
        Public Property RetryAttempts() As String
            Get
                Return mRetryAttempts
            End Get
            Set(ByVal value As String)
                ' Setting the same value again raises no change.
                If value <> mRetryAttempts Then
                    mRetryAttempts = value
                    NotifyPropertyChanged("RetryAttempts")
                End If
            End Set
        End Property

        ''' <summary>
        ''' The amount of time before failure in real time seconds.
        ''' </summary>
        Public Property SecondsToConverge() As String
            Get
                Return mSecondsToConverge
            End Get
            Set(ByVal value As String)
                If value <> mSecondsToConverge Then
                    mSecondsToConverge = value
                    NotifyPropertyChanged("SecondsToConverge")
                End If
            End Set
        End Property

#End Region


#Region "Constructors"

        ''' <summary>
        ''' Creates a new instance of the view model.
        ''' </summary>
        Public Sub New()
            ' These defaults are set before any derived constructor runs, which can then replace
            ' them.
            InitializeValuesToDefault()
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Initializes all values to their default values.
        ''' </summary>
        Private Sub InitializeValuesToDefault()
            ' These are the only retry choices on offer, so CInt on the selected value cannot
            ' fail.
            mPossibleRetryAttempts = New List(Of String)
            mPossibleRetryAttempts.Add("1")
            mPossibleRetryAttempts.Add("2")
            mPossibleRetryAttempts.Add("3")

            ' The defaults are three retries and 15 seconds.
            mRetryAttempts = "3"

            mSecondsToConverge = "15"
        End Sub

        ''' <summary>
        ''' Returns whether or not the seconds to converge is valid.
        ''' </summary>
        ''' <returns>True if the seconds to converge is valid; False otherwise.</returns>
        Protected Function IsSecondsToConvergeValid() As Boolean
            ' The limit must be a whole number of seconds from 1 to 120, because 60 * 2 + 1 = 121
            ' is excluded. "15" and "120" pass; "0" and "121" fail. AndAlso runs CInt only when
            ' the text is numeric.
            Return (IsNumeric(mSecondsToConverge) AndAlso CDbl(mSecondsToConverge) > 0 AndAlso CDbl(mSecondsToConverge) < 60 * 2 + 1 AndAlso CInt(mSecondsToConverge) > 0 AndAlso CInt(mSecondsToConverge) < 60 * 2 + 1)
        End Function

#End Region

    End Class
End Namespace
