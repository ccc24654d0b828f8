' Expands a written list of network interface names into full names. ParseInterfaceList and
' ParseSingleInterface lowercase the input and shorten any port-channel spelling to "p". Each
' comma-separated piece then goes to AddInterface, or to ExpandRange when it holds a dash.
' AddInterface matches the leading letters against the known type names, so "gi0/1" becomes
' "GigabitEthernet0/1". Every parse clears mResults first, and GetResults returns that same list,
' so a later parse changes what an earlier caller holds.
Imports System.Text.RegularExpressions

Namespace Api

    Public Class InterfaceNameExpander
        Inherits InterfaceParserBase

        Private mResults As IList(Of String)

        Private mKnownTypes As IList(Of String)
        ''' <summary>
        ''' Only lowercase letters match, which is why both parse methods lowercase the text before
        ''' it reaches AddInterface.
        ''' </summary>
        Private mPrefixRegex As Regex


        Public ReadOnly Property GetResults() As IEnumerable(Of String)
            Get
                Return mResults
            End Get
        End Property

        Public Sub New()
            mKnownTypes = New List(Of String)
            mKnownTypes.Add("Ethernet")
            mKnownTypes.Add("FastEthernet")
            mKnownTypes.Add("GigabitEthernet")
            mKnownTypes.Add("Loopback")
            mKnownTypes.Add("Port-Channel")
            mKnownTypes.Add("Serial")
            mKnownTypes.Add("Vlan")
            mKnownTypes.Add("Tunnel")

            mResults = New List(Of String)
            mPrefixRegex = New Regex("^[a-z]+")
        End Sub

        Public Function ParseInterfaceList(ByVal text As String) As Boolean
            Dim separators As String() = {","}
            mResults.Clear()
            If Not String.IsNullOrEmpty(text) Then
                text = text.ToLower()
                ' This step must come before the dash check: "port-channel1" holds a dash and
                ' would be taken for a range, but after this it is "p1".
                text = NormalizePortChannel(text)
                Dim parts As String() = text.Split(separators, StringSplitOptions.RemoveEmptyEntries)
                If parts.Count > 0 Then
                    For Each part As String In parts
                        part = Trim(part)
                        If part.Contains("-") Then
                            ' A failing piece returns at once, so mResults keeps whatever the
                            ' earlier pieces added.
                            If ExpandRange(part, mResults) = True Then
                                Continue For
                            End If
                            Return False
                        End If
                        If AddInterface(part, mResults) <> True Then
                            Return False
                        End If
                    Next
                    Return True
                End If
            End If

            ' Null or empty input, or input made only of commas, ends here with False.
            Return False
        End Function

        Public Function ParseSingleInterface(ByVal text As String) As Boolean

            mResults.Clear()
            If Not String.IsNullOrEmpty(text) Then
                text = NormalizePortChannel(text.ToLower())
            End If

            Return AddInterface(text, mResults)

        End Function

        ''' <summary>
        ''' Returns False when the text has no leading letters or they begin no known type. With
        ''' exactly one matching type, the prefix is cut out and the trimmed rest is appended, so
        ''' "fa 0/1" gives "FastEthernet0/1". A rest with inner spaces, or a prefix matching several
        ''' types, still returns True but adds nothing.
        ''' </summary>
        Private Function AddInterface(ByVal text As String, ByVal target As IList(Of String)) As Boolean
            Dim prefixMatch As Match = mPrefixRegex.Match(text)

            If prefixMatch.Value = String.Empty Then Return False

            Dim candidates As New List(Of String)

            For Each candidate As String In mKnownTypes
                If candidate.StartsWith(prefixMatch.Value, StringComparison.OrdinalIgnoreCase) Then
                    candidates.Add(candidate)
                End If
            Next

            If candidates.Count = 0 Then Return False

            If candidates.Count = 1 Then
                text = Trim(text.Replace(prefixMatch.Value, String.Empty))
                If String.Equals(text, text.Replace(" ", String.Empty)) Then
                    Dim fullName As String = candidates.Item(0) + text
                    If Not target.Contains(fullName) Then
                        target.Add(fullName)
                    End If
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Longer spellings are replaced first; replacing "port" first would turn "port-channel"
        ''' into "p-channel", whose dash then looks like a range.
        ''' </summary>
        Private Function NormalizePortChannel(ByVal text As String) As String

            text = text.Replace("port-channel", "p")
            text = text.Replace("port-channe", "p")
            text = text.Replace("port-chann", "p")
            text = text.Replace("port-chan", "p")
            text = text.Replace("port-cha", "p")
            text = text.Replace("port-ch", "p")
            text = text.Replace("port-c", "p")
            text = text.Replace("port-", "p")
            text = text.Replace("port", "p")

            Return text
        End Function

        ''' <summary>
        ''' Ports-Channel1 -4 etc
        ''' </summary>
        Private Function ExpandRange(ByVal text As String, ByVal target As IList(Of String)) As Boolean

            Dim separators() As String = {"-"}
            If String.IsNullOrEmpty(text) Then Return False

            text = text.Replace(" ", String.Empty)

            Dim parts As String() = text.Split(separators, StringSplitOptions.RemoveEmptyEntries)

            ' Only one start and one end are accepted; "gi0/1-4" splits into "gi0/1" and "4".
            If parts.Count <> 2 Then Return False

            Dim endPort As Integer
            Dim baseName As String
            Dim numberMatch As Match

            Dim expanded As New List(Of String)

            If Not AddInterface(parts(0), expanded) Then Return False
            ' AddInterface reports success even when the prefix matched several types.
            ' An empty list is the only sign that the start of the range was not recognised.
            If expanded.Count = 0 Then Return False

            baseName = expanded(0)
            ' The start's trailing digits give beginPort, which is 1 for "GigabitEthernet0/1", and
            ' the text before them is reused for each port.
            numberMatch = Regex.Match(baseName, "\d+\Z")

            Dim beginPort As Integer
            If Not Integer.TryParse(numberMatch.Value, beginPort) Then Return False

            ' The end must be a plain integer, so "gi0/1-0/4" fails here.
            If Not Integer.TryParse(parts(1), endPort) Then Return False

            ' Only a rising range expands: "gi0/1-4" adds GigabitEthernet0/1 through 0/4, while
            ' "gi0/4-4" or "gi0/4-1" returns False.
            If beginPort < endPort Then
                For port As Integer = beginPort To endPort
                    Dim name As String = baseName.Substring(0, baseName.Length - numberMatch.Value.Length)
                    name += port.ToString()
                    If Not target.Contains(name) Then
                        target.Add(name)
                    End If
                Next
                Return True
            End If

            Return False
        End Function

    End Class

End Namespace
