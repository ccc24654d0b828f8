' Holds the OSPF authentication setup of one interface: an on/off flag, a message-digest flag, a
' collection of simple passwords and a list of message-digest key IDs with their keys. Initialize
' must be called after construction and before any key method, because the constructor leaves both
' key stores unset; Clone does this for its copy. IsAuthenticated compares two such objects to
' decide whether neighbours agree. ShowRunningConfig and ShowInterfaceToString render the state as
' configuration lines and as a status summary.
Namespace nsEngine

<System.Runtime.InteropServices.ProgId("OspfAuthentication_NET.OspfAuthentication")> Public Class OspfAuthentication
    Implements System.ICloneable

    Private Structure MessageDigestKeyType
        Dim mKeyID As Integer
        Dim mKey As String
    End Structure

    Dim mEnabled As Boolean
    Dim mMDEnabled As Boolean   '  message-digest authentication variable
    Dim mKeys As Collection     '  Simple Password keys collection
    ''' <summary>
    ''' Slots 1 to mMDKeyCount hold the keys and slot 0 stays empty, so the upper bound always
    ''' equals the key count and keys keep the order in which they were added.
    ''' </summary>
    Dim mMDKeys() As MessageDigestKeyType   ' Message-Digest authentication keys collection
    Dim mMDKeyCount As Integer  ' Message-Digest authentication key count

    Private Sub Class_Initialize_Renamed()

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()

        mKeys = Nothing

    End Sub

    Public Sub Initialize()

        mKeys = New Collection
        ReDim mMDKeys(0)
        mMDKeyCount = 0

    End Sub

    Public ReadOnly Property IsEnabled() As Boolean
        Get
            IsEnabled = mEnabled
        End Get
    End Property

    Public ReadOnly Property IsMd5Enabled() As Boolean
        Get
            IsMd5Enabled = mMDEnabled
        End Get
    End Property

    Public ReadOnly Property AuthType() As String
        Get
            If (Not mEnabled) Then
                AuthType = eOspfAuthentication.eNoAuthentication
            ElseIf (Not mMDEnabled) Then
                AuthType = eOspfAuthentication.eSimplePassword
            Else
                AuthType = eOspfAuthentication.eMessageDigest
            End If
        End Get
    End Property

    Public ReadOnly Property KeyCount() As Integer
        Get
            KeyCount = mKeys.Count
        End Get
    End Property

    Public ReadOnly Property MDKeyCount() As Integer
        Get
            MDKeyCount = mMDKeyCount
        End Get
    End Property

    Public Function KeyExists(ByVal pKey As String) As Boolean

        Dim i As Integer

        For i = 1 To mKeys.Count
            ' If the loop ends without a match, the result is never assigned and stays False.
            If mKeys.Item(i) = pKey Then GoTo KeyFound
        Next

        Exit Function

KeyFound:
        KeyExists = True

    End Function

    Public Function ConfigureKey(ByVal pKey As String) As Boolean

        ' save password to auth collection
        If Len(pKey) = 0 Then Exit Function
        If (Not KeyExists(pKey)) Then
            mKeys.Add(pKey)
        End If
        ConfigureKey = True

    End Function

    Public Sub RemoveKey(ByVal pKey As String)
        Dim i As Integer

        ' Only the first matching entry is removed; the search is repeated to find its index for
        ' Collection.Remove.
        If Not KeyExists(pKey) Then Exit Sub

        For i = 1 To mKeys.Count
            If mKeys.Item(i) = pKey Then GoTo KeyFound
        Next

Exit Sub

KeyFound:
        mKeys.Remove(i)

    End Sub


    ''' <summary>
    ''' Called without an argument, this also clears the message-digest flag, so switching back from
    ''' message digest to simple password needs no separate call.
    ''' </summary>
    Public Sub EnableAuthentication(Optional ByVal pWithMessageDigest As Boolean = False)
        ' enable authentication for interface
        mEnabled = True
        mMDEnabled = pWithMessageDigest
    End Sub

    Public Sub DisableAuthentication()
        ' disable authentication for interface
        mEnabled = False
        mMDEnabled = False
    End Sub

    Public Function MDKeyExists(ByVal pKeyID As Integer, ByVal pKey As String) As Boolean
        Dim lIndexOf As Integer

        lIndexOf = IndexOfMDKey(pKeyID)

        If lIndexOf <> -1 Then
            ' A known ID holding a different key string gives False, as does an unknown ID.
            MDKeyExists = (mMDKeys(lIndexOf).mKey = pKey)
        End If
    End Function

    Private Function IndexOfMDKey(ByVal pKeyID As Integer) As Integer
        Dim i As Integer
        Dim lKeyIndex As Integer

        ' Returns the 1-based slot of the ID, or -1 when no configured key has it.
        lKeyIndex = -1 ' assume key doesn't exist
        For i = 1 To mMDKeyCount
            If mMDKeys(i).mKeyID = pKeyID Then
                GoTo KeyFound
            End If
        Next

        IndexOfMDKey = lKeyIndex
        Exit Function

KeyFound:
        lKeyIndex = i

        IndexOfMDKey = lKeyIndex
    End Function

    Public Function ConfigureMDKey(ByVal pKeyID As Integer, ByVal pKey As String) As Boolean
        ' save password to auth collection
        Dim lKeyIndex As Integer

        lKeyIndex = IndexOfMDKey(pKeyID)
        ' Only IDs 0 to 255 with a non-empty key are accepted, and an existing ID is rejected
        ' rather than overwritten, so changing a key means removing its ID first. For example,
        ' with IDs 5 and 7 stored, adding 9 raises the count to 3 and writes slot 3.
        If pKeyID >= 0 And pKeyID <= 255 And Len(pKey) <> 0 And lKeyIndex = -1 Then
            mMDKeyCount = mMDKeyCount + 1
            ReDim Preserve mMDKeys(mMDKeyCount)
            mMDKeys(mMDKeyCount).mKey = pKey
            mMDKeys(mMDKeyCount).mKeyID = pKeyID
            ConfigureMDKey = True
        End If
    End Function

    Public Sub RemoveMDKey(ByVal pKeyID As Integer)
        Dim i As Integer
        Dim lKeyIndex As Integer

        lKeyIndex = IndexOfMDKey(pKeyID)
        If lKeyIndex <> -1 Then
            ' The entries after the removed one shift down one slot before the array shrinks;
            ' removing ID 7 from 5,7,9 leaves 5,9 with a count of 2.
            For i = lKeyIndex To mMDKeyCount - 1
                mMDKeys(i).mKey = mMDKeys(i + 1).mKey
                mMDKeys(i).mKeyID = mMDKeys(i + 1).mKeyID
            Next

            mMDKeyCount = mMDKeyCount - 1
            ReDim Preserve mMDKeys(mMDKeyCount)
        End If
    End Sub

    Public Function IsAuthenticated(ByVal pAuth As OspfAuthentication) As Boolean
        ' called when passing OSPF packets between interfaces
        Dim lCounter As Integer

        ' check if authentication is enabled
        If mEnabled And (Not mMDEnabled) Then
            ' simple password

            If pAuth.IsEnabled And (Not pAuth.IsMd5Enabled) Then
                ' found key?
                For lCounter = 1 To mKeys.Count
                    ' One shared password is enough, even if the peer's list holds others.
                    If pAuth.KeyExists(mKeys.Item(lCounter)) Then
                        IsAuthenticated = True
                        Exit Function
                    End If
                Next lCounter
                ' if no authentication is used on both interfaces
                If KeyCount = 0 And pAuth.KeyCount = 0 Then
                    IsAuthenticated = True
                End If
            End If
        ElseIf mEnabled And mMDEnabled Then
            ' message digest
            If pAuth.IsEnabled And pAuth.IsMd5Enabled Then
                ' found key?
                For lCounter = 1 To mMDKeyCount
                    ' A digest key matches only when the peer has the same key ID holding the same
                    ' key string.
                    If pAuth.MDKeyExists(mMDKeys(lCounter).mKeyID, mMDKeys(lCounter).mKey) Then
                        IsAuthenticated = True
                        Exit Function
                    End If
                Next lCounter
                ' if no authentication is used on both interfaces
                If MDKeyCount = 0 And pAuth.MDKeyCount = 0 Then
                    IsAuthenticated = True
                End If
            End If
        ElseIf (Not mEnabled) And (Not mMDEnabled) And (Not pAuth.IsEnabled) And (Not pAuth.IsMd5Enabled) Then
            ' no authentication at all
            IsAuthenticated = True
        End If
    End Function

    Public Function ShowRunningConfig(Optional ByVal pIndention As String = " ") As String
        Dim i As Integer
        Dim lString As String

        ' add authentication type first
        If mEnabled Then
            lString = pIndention & "ip ospf authentication"
            If mMDEnabled Then
                lString = lString & " message-digest"
            End If
            lString = lString & vbCrLf
        End If

        ' add simple password authentication keys
        For i = 1 To mKeys.Count
            lString = lString & pIndention & "ip ospf authentication-key " & mKeys.Item(i) & vbCrLf
        Next i

        ' add message Digest authentication keys
        For i = 1 To mMDKeyCount
            ' With message digest on and one key with ID 1 and key "abc", the default indent gives
            ' " ip ospf authentication message-digest" and then " ip ospf message-digest-key 1 md5
            ' abc".
            lString = lString & pIndention & "ip ospf message-digest-key " & mMDKeys(i).mKeyID & " md5 " & mMDKeys(i).mKey & vbCrLf
        Next i

        ShowRunningConfig = lString
    End Function

    Friend Function ShowInterfaceToString(Optional ByVal pIndention As String = "  ") As String
        ' When authentication is off, neither branch runs and the result is Nothing.
        If mEnabled And (Not mMDEnabled) Then
            ShowInterfaceToString = pIndention & "Simple password authentication enabled" & vbCrLf
        ElseIf mMDEnabled Then
            ShowInterfaceToString = pIndention & "Message digest authentication enabled" & vbCrLf
            If mMDKeyCount > 0 Then
                ' The youngest key is the one in the last slot, which is the most recently added
                ' ID still configured.
                ShowInterfaceToString = ShowInterfaceToString & pIndention & "  Youngest key id is " & mMDKeys(mMDKeyCount).mKeyID & vbCrLf
            End If
        End If
    End Function

    Public Function Clone() As OspfAuthentication
        Dim lAuth As OspfAuthentication
        Dim i As Integer

        lAuth = New OspfAuthentication
        lAuth.Initialize()
        If mEnabled Then lAuth.EnableAuthentication()
        ' This call must come after the plain one, because EnableAuthentication(True) sets both
        ' flags while the plain call clears the digest flag.
        If mMDEnabled Then lAuth.EnableAuthentication(True)
        ' Keys are replayed through the public methods in stored order, so the copy keeps the same
        ' order in a new collection and a new array.
        For i = 1 To mKeys.Count
            lAuth.ConfigureKey(mKeys.Item(i))
        Next i
        For i = 1 To mMDKeyCount
            lAuth.ConfigureMDKey(mMDKeys(i).mKeyID, mMDKeys(i).mKey)
        Next

        Clone = lAuth
    End Function

    Private Function Clone1() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function
End Class
End Namespace
