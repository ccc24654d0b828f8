' Models a DNS message in memory as a kind flag plus lists of questions and answers, with no wire
' encoding. Callers build a message, add DnsQuestion and DnsAnswer entries to the exposed lists,
' and later resolve a host name to an address with FindAddress. Every question and answer starts
' with the single record type and class value its enum defines, so entries differ only by name
' and, for answers, by address. Query and Request share one enum value, as do Response and Reply.
Namespace Dns

    Public Class DnsMessage

        Public Const Protocol As String = "DNS"

        Private _Queries As System.Collections.Generic.List(Of DnsMessage.DnsQuestion)

        Private _Answers As System.Collections.Generic.List(Of DnsMessage.DnsAnswer)

        Private _Type As DnsMessage.MessageType

        ''' <summary>
        ''' The getter hands out the stored list itself, so adding to Questions changes this
        ''' message. The setter replaces the list outright and accepts Nothing.
        ''' </summary>
        Public Property Questions() As System.Collections.Generic.List(Of DnsMessage.DnsQuestion)
            Get
                Return Me._Queries
            End Get
            Set(value As System.Collections.Generic.List(Of DnsMessage.DnsQuestion))
                Me._Queries = value
            End Set
        End Property

        ''' <summary>
        ''' Shares the same list the way Questions does. FindAddress enumerates this list, so
        ''' assigning Nothing makes a later FindAddress call throw NullReferenceException.
        ''' </summary>
        Public Property Answers() As System.Collections.Generic.List(Of DnsMessage.DnsAnswer)
            Get
                Return Me._Answers
            End Get
            Set(value As System.Collections.Generic.List(Of DnsMessage.DnsAnswer))
                Me._Answers = value
            End Set
        End Property

        Public Property Kind() As DnsMessage.MessageType
            Get
                Return Me._Type
            End Get
            Set(value As DnsMessage.MessageType)
                Me._Type = value
            End Set
        End Property

        ''' <summary>
        ''' A new message starts as a query with empty, non-null lists, so FindAddress on a fresh
        ''' message returns Nothing rather than failing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.Questions = New System.Collections.Generic.List(Of DnsMessage.DnsQuestion)
            Me.Answers = New System.Collections.Generic.List(Of DnsMessage.DnsAnswer)
            Me.Kind = DnsMessage.MessageType.Query
        End Sub

        ''' <summary>
        ''' Scans the answers in list order and returns the address of the first one whose Name
        ''' equals pName, so with duplicate names the earliest-added answer wins. For example,
        ''' answers "a"→X, "b"→Y, "a"→Z looked up with "a" give X. Returns Nothing when no answer
        ''' matches.
        ''' </summary>
        Public Function FindAddress(ByVal pName As String) As nsEngine.IIPAddress
            Dim answer As DnsMessage.DnsAnswer
            For Each answer In Me.Answers
                If (answer.Name = pName) Then
                    Return answer.Address
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' In practice a question carries only a name, because its type and class are fixed to the
        ''' only values their enums define until reassigned.
        ''' </summary>
        Public Class DnsQuestion

            Private _Name As String

            Private _Type As DnsMessage.RecordType

            Private _Class As DnsMessage.RecordClass

            Public Property Name() As String
                Get
                    Return Me._Name
                End Get
                Set(value As String)
                    Me._Name = value
                End Set
            End Property

            Public Property Type() As DnsMessage.RecordType
                Get
                    Return Me._Type
                End Get
                Set(value As DnsMessage.RecordType)
                    Me._Type = value
                End Set
            End Property

            Public Property [Class]() As DnsMessage.RecordClass
                Get
                    Return Me._Class
                End Get
                Set(value As DnsMessage.RecordClass)
                    Me._Class = value
                End Set
            End Property

            Public Sub New(ByVal pName As String)
                MyBase.New()
                Me.Name = pName
                Me.Type = DnsMessage.RecordType.None
                Me.Class = DnsMessage.RecordClass.Unspecified
            End Sub
        End Class

        ''' <summary>
        ''' Pairs a name with the address FindAddress returns. The address is stored as given,
        ''' including Nothing, which FindAddress then returns exactly as it would a miss.
        ''' </summary>
        Public Class DnsAnswer

            Private _Name As String

            Private _Type As DnsMessage.RecordType

            Private _Class As DnsMessage.RecordClass

            Private _Address As nsEngine.IIPAddress

            Public Property Name() As String
                Get
                    Return Me._Name
                End Get
                Set(value As String)
                    Me._Name = value
                End Set
            End Property

            Public Property Type() As DnsMessage.RecordType
                Get
                    Return Me._Type
                End Get
                Set(value As DnsMessage.RecordType)
                    Me._Type = value
                End Set
            End Property

            Public Property [Class]() As DnsMessage.RecordClass
                Get
                    Return Me._Class
                End Get
                Set(value As DnsMessage.RecordClass)
                    Me._Class = value
                End Set
            End Property

            Public Property Address() As nsEngine.IIPAddress
                Get
                    Return Me._Address
                End Get
                Set(value As nsEngine.IIPAddress)
                    Me._Address = value
                End Set
            End Property

            Public Sub New(ByVal pName As String, ByVal pAddress As nsEngine.IIPAddress)
                MyBase.New()
                Me.Name = pName
                Me.Type = DnsMessage.RecordType.None
                Me.Class = DnsMessage.RecordClass.Unspecified
                Me.Address = pAddress
            End Sub
        End Class

        ''' <summary>
        ''' Request and Reply are aliases, so a message set to Request reads back as Query and
        ''' compares equal to it. Code cannot tell the two names apart.
        ''' </summary>
        Public Enum MessageType

            Query = 0

            Response = 1

            Request = Query

            Reply = Response
        End Enum

        ''' <summary>
        ''' This enum declares only one member, so every question and answer holds None unless
        ''' another numeric value is cast in.
        ''' </summary>
        Public Enum RecordType

            None = 0
        End Enum

        Public Enum RecordClass

            Unspecified = 0
        End Enum
    End Class

End Namespace
