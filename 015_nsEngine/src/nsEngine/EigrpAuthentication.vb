' Keeps EIGRP authentication settings per interface and key chains per router, and decides whether
' an incoming packet's key chain authenticates. Both are stored in 1-based arrays paired with
' count fields. Interface entries are keyed by AS string plus address family and hold both a hash
' algorithm and a key-chain name. Each add/remove pair edits one of those two fields, and an entry
' is dropped only once both are empty. Key-chain editing is stateful: Add_Keychain selects a chain
' through current_keychain_index, Add_Keychain_Key selects a key through currentKeyIndex, and the
' lifetime setters then write to that selected key. The accept and send predicates compare those
' lifetimes against Now, and both packet authentication and the show output use them.
Namespace nsEngine
Module EigrpAuthentication

#Region "General"
    ''' <summary>
    ''' Upserts the hash algorithm for the (asn, addressFamily) entry. A matching entry keeps its
    ''' keychainName, while a new entry is appended with no keychainName set. Slot 0 is never used,
    ''' so after each add the array upper bound equals eigrp_authentication_num_of.
    ''' </summary>
    Public Sub Add_Eigrp_Authentication(ByRef pInterface As int_type, ByRef asn As String, addressFamily As Common.ChecksumMode, ByRef hashAlgorithm As String)
        Dim update As Boolean
        Dim updateIndex As Short

        ' The scan stops at the first match. Every add checks for an existing pair first, so each
        ' (asn, addressFamily) pair occupies at most one entry.
        For i As Short = 1 To pInterface.eigrp_authentication_num_of
            If pInterface.eigrp_authentication(i).asn = asn AndAlso pInterface.eigrp_authentication(i).addressFamily = addressFamily Then
                update = True
                updateIndex = i
                Exit For
            End If
        Next i


        If update Then
            pInterface.eigrp_authentication(updateIndex).hashAlgorithm = hashAlgorithm
        End If

        If Not update Then
            pInterface.eigrp_authentication_num_of += CShort(1)
            ' ReDim Preserve grows the array by one and keeps the existing entries. For example, a
            ' count of 2 becomes 3, and the new slot 3 is filled by the next three lines.
            ReDim Preserve pInterface.eigrp_authentication(pInterface.eigrp_authentication_num_of)
            pInterface.eigrp_authentication(pInterface.eigrp_authentication_num_of).asn = asn
            pInterface.eigrp_authentication(pInterface.eigrp_authentication_num_of).addressFamily = addressFamily
            pInterface.eigrp_authentication(pInterface.eigrp_authentication_num_of).hashAlgorithm = hashAlgorithm
        End If

    End Sub

    ''' <summary>
    ''' Clears only the hash algorithm for the pair. The whole entry is removed only when its
    ''' keychainName is also blank, and an unknown pair changes nothing.
    ''' </summary>
    Public Sub Remove_Eigrp_Authentication(ByRef pInterface As int_type, ByRef asn As String, addressFamily As Common.ChecksumMode)
        Dim found As Boolean
        Dim foundindex As Short

        For i As Short = 1 To pInterface.eigrp_authentication_num_of
            If pInterface.eigrp_authentication(i).asn = asn AndAlso pInterface.eigrp_authentication(i).addressFamily = addressFamily Then
                found = True
                foundindex = i
                Exit For
            End If
        Next i


        If found Then
            pInterface.eigrp_authentication(foundindex).hashAlgorithm = ""

            If pInterface.eigrp_authentication(foundindex).keychainName = "" Then
                ' Shifts later entries down over the removed one. For example, with 3 entries and
                ' index 2 removed, slot 2 takes slot 3, the count drops to 2, and ReDim Preserve
                ' trims the now-duplicate last slot.
                For j As Integer = foundindex To pInterface.eigrp_authentication_num_of - 1
                    pInterface.eigrp_authentication(j) = pInterface.eigrp_authentication(j + 1)
                Next
                pInterface.eigrp_authentication_num_of -= CShort(1)
                ReDim Preserve pInterface.eigrp_authentication(pInterface.eigrp_authentication_num_of)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The integer AS is converted to text so it matches the stored asn string, for example 100
    ''' becomes "100". The result is True only when an entry exists and its hashAlgorithm is
    ''' non-empty; a keychain-only entry returns False.
    ''' </summary>
    Public Function IsInterfaceAuthenticatingEigrp(ByRef pInterface As int_type, pAS As Integer, addressFamily As Common.ChecksumMode) As Boolean
        Dim Index As Integer = GetIndexOfEigrpAuthenticationByAS(pInterface.eigrp_authentication, CStr(pAS), addressFamily)

        If Index <> -1 Then
            Return CBool(Not String.IsNullOrEmpty(pInterface.eigrp_authentication(Index).hashAlgorithm))

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Bounds the search by UBound instead of a count, which matches the count because every add
    ''' and remove resizes the array to it. A Nothing array gives an end index of 0, so the loop
    ''' does not run and -1 is returned; index 0 is never examined.
    ''' </summary>
    Public Function GetIndexOfEigrpAuthenticationByAS(ByRef pEigrpAuthentications() As eigrp_authentication_type, pAS As String, addressFamily As Common.ChecksumMode) As Integer
        Dim retval As Integer = -1

        Dim intStartIndex, intEndIndex As Integer
        If pEigrpAuthentications Is Nothing Then
            intStartIndex = 0
        Else
            intStartIndex = UBound(pEigrpAuthentications)
        End If
        intEndIndex = intStartIndex

        For eaIndex As Integer = 1 To intEndIndex
            If pEigrpAuthentications(eaIndex).asn = pAS AndAlso pEigrpAuthentications(eaIndex).addressFamily = addressFamily Then
                retval = eaIndex
                Exit For
            End If
        Next

        Return retval
    End Function

    ''' <summary>
    ''' Mirrors Remove_Eigrp_Authentication but clears the keychain name. The entry survives while a
    ''' hash algorithm is still set.
    ''' </summary>
    Public Sub Remove_Eigrp_Authentication_Keychain(ByRef pInterface As int_type, ByRef asn As String, addressFamily As Common.ChecksumMode)
        Dim found As Boolean
        Dim foundindex As Short

        For i As Short = 1 To pInterface.eigrp_authentication_num_of
            If pInterface.eigrp_authentication(i).asn = asn AndAlso pInterface.eigrp_authentication(i).addressFamily = addressFamily Then
                found = True
                foundindex = i
                Exit For
            End If
        Next i


        If found Then
            pInterface.eigrp_authentication(foundindex).keychainName = ""

            If pInterface.eigrp_authentication(foundindex).hashAlgorithm = "" Then
                For j As Integer = foundindex To pInterface.eigrp_authentication_num_of - 1
                    pInterface.eigrp_authentication(j) = pInterface.eigrp_authentication(j + 1)
                Next
                pInterface.eigrp_authentication_num_of -= CShort(1)
                ReDim Preserve pInterface.eigrp_authentication(pInterface.eigrp_authentication_num_of)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Upserts the key-chain name for the pair. A newly created entry has no hashAlgorithm, so the
    ''' interface is not treated as authenticating until Add_Eigrp_Authentication sets one.
    ''' </summary>
    Public Sub Add_Eigrp_Authentication_Keychain(ByRef pInterface As int_type, ByRef asn As String, addressFamily As Common.ChecksumMode, ByRef keychainName As String)
        Dim update As Boolean
        Dim updateIndex As Integer

        For i As Integer = 1 To pInterface.eigrp_authentication_num_of
            If pInterface.eigrp_authentication(i).asn = asn AndAlso pInterface.eigrp_authentication(i).addressFamily = addressFamily Then
                update = True
                updateIndex = i
                Exit For
            End If
        Next i

        If update Then
            pInterface.eigrp_authentication(updateIndex).keychainName = keychainName
        End If

        If Not update Then
            pInterface.eigrp_authentication_num_of += CShort(1)
            ReDim Preserve pInterface.eigrp_authentication(pInterface.eigrp_authentication_num_of)
            pInterface.eigrp_authentication(pInterface.eigrp_authentication_num_of).asn = asn
            pInterface.eigrp_authentication(pInterface.eigrp_authentication_num_of).addressFamily = addressFamily
            pInterface.eigrp_authentication(pInterface.eigrp_authentication_num_of).keychainName = keychainName

        End If
    End Sub

    ''' <summary>
    ''' Returns True only if the interface entry for the AS and family has a hash algorithm, and the
    ''' router holds a key chain with the entry's name. That local chain must also share at least
    ''' one key string with the incoming chain under matching lifetimes. Every other path returns
    ''' False, including a missing entry or a missing chain.
    ''' </summary>
    Public Function EigrpAuthenticatePacket(ByRef pRouter As router_type, ByRef pInterfaceID As Integer, ByRef pAuthenticationKeychain As keychain_type, pAS As String, addressFamily As Common.ChecksumMode) As Boolean
        Dim found As Boolean
        Dim keychainIndex As Short
        Dim foundKeyChainIndex As Short
        Dim keyIndex As Short
        With pRouter.interFace(pInterfaceID)
            'look for AS in interface
            For EaIndex As Short = 1 To .eigrp_authentication_num_of
                If .eigrp_authentication(EaIndex).asn = pAS AndAlso .eigrp_authentication(EaIndex).addressFamily = addressFamily Then
                    'return false if we do not authenticate
                    If .eigrp_authentication(EaIndex).hashAlgorithm = "" Then Return False
                    'if we do authenticate, then check for the key chain and find a match
                    For keychainIndex = 1 To pRouter.key_chains_num_of
                        ' Takes the first router key chain whose name equals the entry's
                        ' keychainName. If none matches, found stays False and the function
                        ' returns False.
                        If pRouter.key_chains(keychainIndex).keychainName = .eigrp_authentication(EaIndex).keychainName Then
                            foundKeyChainIndex = keychainIndex
                            found = True
                            Exit For
                        End If
                    Next
                End If
            Next

            If found Then
                For i As Short = 1 To pAuthenticationKeychain.keysNumOf
                    For y As Short = 1 To pRouter.key_chains(foundKeyChainIndex).keysNumOf
                        ' A pair of keys matches when their strings are equal, the incoming key is
                        ' within its send lifetime and the local key is within its accept
                        ' lifetime. The non-short-circuit And evaluates both lifetime checks. For
                        ' example, incoming key "abc" still sending against local key "abc" still
                        ' accepting returns True.
                        If pAuthenticationKeychain.Keys(i).keyString = pRouter.key_chains(foundKeyChainIndex).Keys(y).keyString _
                        AndAlso (IsAuthenticationKeySending(pAuthenticationKeychain.Keys(i)) And IsAuthenticationKeyAccepting(pRouter.key_chains(foundKeyChainIndex).Keys(y))) Then
                            Return True
                        End If
                    Next y
                Next
                Return False
            Else
                Return False
            End If
        End With

    End Function

#End Region
    ''' <summary>
    ''' Appends a new chain when the name is unknown. Either way, the chain becomes current so that
    ''' later key commands act on it.
    ''' </summary>
    Public Sub Add_Keychain(ByRef pRouter As router_type, keychainName As String)
        Dim update As Boolean
        Dim updateIndex As Short

        For i As Short = 1 To pRouter.key_chains_num_of
            If pRouter.key_chains(i).keychainName = keychainName Then
                update = True
                updateIndex = i
                Exit For
            End If
        Next


        If update Then GoTo skipAdd

        pRouter.key_chains_num_of += CShort(1)
        ReDim Preserve pRouter.key_chains(pRouter.key_chains_num_of)

        ' The new chain sits at index key_chains_num_of, so that value is also its current index.
        pRouter.current_keychain_index = pRouter.key_chains_num_of
        pRouter.key_chains(pRouter.key_chains_num_of).keychainName = keychainName
        Exit Sub
skipAdd:

        ' An existing chain is only reselected; its keys are left untouched.
        pRouter.current_keychain_index = updateIndex
    End Sub


    ''' <summary>
    ''' Removes the named chain by shifting later chains down and trimming the array. An unknown
    ''' name changes nothing.
    ''' </summary>
    Public Sub Remove_Keychain(ByRef pRouter As router_type, keychainName As String)

        Dim found As Boolean
        Dim foundIndex As Short

        For i As Short = 1 To pRouter.key_chains_num_of
            If pRouter.key_chains(i).keychainName = keychainName Then
                found = True
                foundIndex = i
                Exit For
            End If
        Next i

        If found Then
            For i As Short = foundIndex To pRouter.key_chains_num_of - 1
                pRouter.key_chains(i) = pRouter.key_chains(i + 1)

            Next i
            pRouter.key_chains_num_of -= CShort(1)
            ReDim Preserve pRouter.key_chains(pRouter.key_chains_num_of)


        End If

    End Sub
    ''' <summary>
    ''' Acts on the chain chosen by current_keychain_index, so Add_Keychain must run first. keyID
    ''' must be numeric text, because CDbl and CInt throw on anything else. An existing key ID is
    ''' just reselected as the current key.
    ''' </summary>
    Public Sub Add_Keychain_Key(ByRef pRouter As router_type, keyID As String)
        Dim update As Boolean
        Dim add As Boolean
        Dim updateIndex As Integer
        Dim add_before_index As Integer

        With pRouter.key_chains(pRouter.current_keychain_index)
            For i As Short = 1 To .keysNumOf
                If .Keys(i).keyID = CDbl(keyID) Then
                    update = True
                    updateIndex = i
                    Exit For
                End If
            Next
            If update Then
                GoTo skipAdd
            End If

            'keys must be sorted by key ID from smallest to largest
            For i As Short = 1 To .keysNumOf
                ' Finds the first key with a larger ID so the list stays in ascending order. For
                ' example, with IDs 1, 5 and 9, adding 3 gives add_before_index 2. An ID larger
                ' than all existing IDs leaves the index at 0, which falls through to appending.
                If .Keys(i).keyID > CDbl(keyID) Then
                    add_before_index = i
                    Exit For
                End If
            Next i

            If add_before_index <> 0 Then
                add = True
                .keysNumOf += CShort(1)
                ReDim Preserve .Keys(.keysNumOf)

                ' Moves keys up from the end to make room. With the example above, the count
                ' becomes 4, slot 4 takes 9 and slot 3 takes 5, which frees slot 2.
                For i As Integer = .keysNumOf To add_before_index + 1 Step -1
                    .Keys(i) = .Keys(i - 1)
                Next i

                ' Resets the slot so the copy of the shifted key leaves no key string or times
                ' behind before the new ID is written.
                .Keys(add_before_index) = Nothing
                .Keys(add_before_index).keyID = CInt(keyID)
                ' A lifetime of -2 is a negative duration, so the predicates treat the key as
                ' valid from its start time onward until a duration or end time is configured.
                .Keys(add_before_index).acceptLifetimeDuration = -2
                .Keys(add_before_index).sendLifetimeDuration = -2
                .currentKeyIndex = CShort(add_before_index)
            End If
            If add Then
                Exit Sub
            End If

            ' Appends after every existing key when no larger ID was found, for example when
            ' adding 12 to IDs 1, 5 and 9.
            .keysNumOf += CShort(1)
            ReDim Preserve .Keys(.keysNumOf)

            .Keys(.keysNumOf).keyID = CInt(keyID)
            .Keys(.keysNumOf).acceptLifetimeDuration = -2
            .Keys(.keysNumOf).sendLifetimeDuration = -2

            .currentKeyIndex = .keysNumOf
            Exit Sub
        End With
' Reached only when the key ID already exists; it makes that key current without changing its
' settings.
skipAdd:
        With pRouter.key_chains(pRouter.current_keychain_index)
            .currentKeyIndex = CShort(updateIndex)
        End With

    End Sub

    ''' <summary>
    ''' Removes the key with the given ID from the current chain and keeps the remaining keys in
    ''' order. An ID that is not present changes nothing.
    ''' </summary>
    Public Sub Remove_Keychain_Key(ByRef pRouter As router_type, keyID As String)
        Dim found As Boolean
        Dim foundIndex As Short

        With pRouter.key_chains(pRouter.current_keychain_index)
            For i As Short = 1 To .keysNumOf
                If .Keys(i).keyID = CDbl(keyID) Then
                    found = True
                    foundIndex = i
                    Exit For
                End If
            Next
            If found Then
                For i As Short = foundIndex To .keysNumOf - 1
                    .Keys(i) = .Keys(i + 1)
                Next
                .keysNumOf -= CShort(1)
                ReDim Preserve .Keys(.keysNumOf)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Joins time, day, month and year with spaces and parses the result with CDate using the
    ''' current culture. Text that cannot be parsed throws InvalidCastException. The value is
    ''' written to the currently selected key of the currently selected chain.
    ''' </summary>
    Public Sub Add_Keychain_Key_Accept_Start_Time(ByRef pRouter As router_type, ByRef startTime As String, ByRef startDay As String, ByRef startMonth As String, ByRef startYear As String)
        With pRouter.key_chains(pRouter.current_keychain_index)
            .Keys(.currentKeyIndex).acceptLifetimeStartTime = CDate(startTime & " " & startDay & " " & startMonth & " " & startYear)
        End With
    End Sub

    Public Sub Add_Keychain_Key_Accept_End_Time(ByRef pRouter As router_type, ByRef startTime As String, ByRef startDay As String, ByRef startMonth As String, ByRef startYear As String)
        With pRouter.key_chains(pRouter.current_keychain_index)
            .Keys(.currentKeyIndex).acceptLifetimeEndTime = CDate(startTime & " " & startDay & " " & startMonth & " " & startYear)
            ' A duration of 0 switches the accept check to the end-time branch.
            pRouter.key_chains(pRouter.current_keychain_index).Keys(.currentKeyIndex).acceptLifetimeDuration = 0
        End With
    End Sub

    ''' <summary>
    ''' A positive duration counts seconds from the accept start time and overrides end-time mode. A
    ''' negative value makes the key accept indefinitely once started.
    ''' </summary>
    Public Sub Add_Keychain_Key_Accept_Duration(ByRef pRouter As router_type, duration As Integer)
        With pRouter.key_chains(pRouter.current_keychain_index)
            .Keys(.currentKeyIndex).acceptLifetimeDuration = duration
        End With
    End Sub

    Public Sub Add_Keychain_Key_Send_Start_Time(ByRef pRouter As router_type, ByRef startTime As String, ByRef startDay As String, ByRef startMonth As String, ByRef startYear As String)
        With pRouter.key_chains(pRouter.current_keychain_index)
            .Keys(.currentKeyIndex).sendLifetimeStartTime = CDate(startTime & " " & startDay & " " & startMonth & " " & startYear)
        End With
    End Sub

    Public Sub Add_Keychain_Key_Send_End_Time(ByRef pRouter As router_type, ByRef startTime As String, ByRef startDay As String, ByRef startMonth As String, ByRef startYear As String)
        With pRouter.key_chains(pRouter.current_keychain_index)
            .Keys(.currentKeyIndex).sendLifetimeEndTime = CDate(startTime & " " & startDay & " " & startMonth & " " & startYear)
            ' A duration of 0 switches the send check to the end-time branch.
            pRouter.key_chains(pRouter.current_keychain_index).Keys(.currentKeyIndex).sendLifetimeDuration = 0
        End With
    End Sub

    ''' <summary>
    ''' Unlike the other setters, this one writes to temp_router's current chain and key rather than
    ''' to a router passed in by the caller.
    ''' </summary>
    Public Sub Add_Keychain_Key_Send_Duration(ByRef duration As Integer)
        With temp_router.key_chains(temp_router.current_keychain_index)
            .Keys(.currentKeyIndex).sendLifetimeDuration = duration
        End With
    End Sub

    ''' <summary>
    ''' Checks the accept window against Now. For example, with a start of 10:00:00 and a duration
    ''' of 3600, the key accepts at 10:30:00 because 1800 &lt; 3600, but not at 11:00:00 because
    ''' 3600 is not &lt; 3600.
    ''' </summary>
    Public Function IsAuthenticationKeyAccepting(ByRef Key As keychain_key_type) As Boolean
        ' The start time must be at least one second in the past; a key whose start is now or in
        ' the future is not accepting.
        If CDbl(NewDateDiff("s", Key.acceptLifetimeStartTime, Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) > 0 Then
            If Key.acceptLifetimeDuration > 0 Then
                If CDbl(NewDateDiff("s", Key.acceptLifetimeStartTime, Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) < Key.acceptLifetimeDuration Then
                    Return True
                Else
                    Return False
                End If
            ElseIf Key.acceptLifetimeDuration < 0 Then
                Return True
            Else 'using end time
                ' Duration 0 means end-time mode, and the end time must still lie strictly after
                ' Now.
                If CDbl(NewDateDiff("s", Now, Key.acceptLifetimeEndTime, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same rules as IsAuthenticationKeyAccepting, applied to the send start time, send duration
    ''' and send end time.
    ''' </summary>
    Public Function IsAuthenticationKeySending(ByRef Key As keychain_key_type) As Boolean
        If CDbl(NewDateDiff("s", Key.sendLifetimeStartTime, Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) > 0 Then
            If Key.sendLifetimeDuration > 0 Then
                If CDbl(NewDateDiff("s", Key.sendLifetimeStartTime, Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) < Key.sendLifetimeDuration Then
                    Return True
                Else
                    Return False
                End If
            ElseIf Key.sendLifetimeDuration < 0 Then
                Return True
            Else 'using end time
                If CDbl(NewDateDiff("s", Now, Key.sendLifetimeEndTime, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Bounds the search by UBound, as GetIndexOfEigrpAuthenticationByAS does. It returns the first
    ''' chain with the exact name, or -1 for a Nothing array or no match.
    ''' </summary>
    Public Function GetIndexOfKeychainByName(ByRef pKeychains() As keychain_type, pKeychainName As String) As Integer
        Dim retval As Integer = -1

        Dim intStartIndex, intEndIndex As Integer
        If pKeychains Is Nothing Then
            intStartIndex = 0
        Else
            intStartIndex = UBound(pKeychains)
        End If
        intEndIndex = intStartIndex

        For x As Integer = 1 To intEndIndex
            If pKeychains(x).keychainName = pKeychainName Then
                retval = x
                Exit For
            End If
        Next

        Return retval
    End Function

    ''' <summary>
    ''' Returns the default keychain_type when the name is empty or no chain has that name, so
    ''' callers get a value with no keys instead of an error.
    ''' </summary>
    Public Function GetKeychainByName(ByRef pKeychains() As keychain_type, pKeychainName As String) As keychain_type
        Dim retval As keychain_type


        If Not IsStringEmpty(pKeychainName) Then
            Dim keychainIndex As Integer = GetIndexOfKeychainByName(pKeychains, pKeychainName)
            If keychainIndex <> -1 Then
                retval = pKeychains(keychainIndex)
            End If
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Builds the text listing for one chain: a key line per key, plus accept and send lifetime
    ''' lines. An unknown chain name returns Nothing because retval is never assigned.
    ''' </summary>
    Public Function GetShowKeyChainSpecific(ByRef pRouter As router_type, pKeyChain As String) As String
        Try
            Dim retval As String
            Dim keyChainIndex As Integer = GetIndexOfKeychainByName(pRouter.key_chains, pKeyChain)
            If keyChainIndex <> -1 Then
                With pRouter.key_chains(keyChainIndex)
                    retval = "Key-chain " & .keychainName & ":"
                    For i As Integer = 1 To .keysNumOf
                        retval &= vbCrLf & "    key " & .Keys(i).keyID & " -- text """ & .Keys(i).keyString & """"
                        ' A lifetime line is printed only when TryFormat of the start time does
                        ' not yield "1899".
                        If TryFormat(.Keys(i).acceptLifetimeStartTime, "YYYY") <> "1899" Then
                            retval &= vbCrLf & "        accept lifetime (" & TryFormat(.Keys(i).acceptLifetimeStartTime, "hh:mm:ss MMM dd YYYY") & ") - "
                            'checking duration vs end time
                            If .Keys(i).acceptLifetimeDuration > 0 Then
                                retval &= "(duration " & .Keys(i).acceptLifetimeDuration & ")"
                            ' Only -1 prints "(infinite)". Every other non-positive duration,
                            ' including 0 and the creation default of -2, prints the stored end
                            ' time.
                            ElseIf .Keys(i).acceptLifetimeDuration = -1 Then
                                retval &= "(infinite)"
                            Else
                                retval &= "(" & TryFormat(.Keys(i).acceptLifetimeEndTime, "hh:mm:ss MMM dd YYYY") & ")"
                            End If
                        End If
                        ' The validity marker is evaluated even when no lifetime line was printed,
                        ' in which case it is appended to the key line itself.
                        If IsAuthenticationKeyAccepting(.Keys(i)) Then retval &= " [valid now]"

                        If TryFormat(.Keys(i).sendLifetimeStartTime, "YYYY") <> "1899" Then
                            retval &= vbCrLf & "        send lifetime (" & TryFormat(.Keys(i).sendLifetimeStartTime, "hh:mm:ss MMM dd YYYY") & ") - "
                            If .Keys(i).sendLifetimeDuration > 0 Then
                                retval &= "(duration " & .Keys(i).sendLifetimeDuration & ")"
                            ElseIf .Keys(i).sendLifetimeDuration = -1 Then
                                retval &= "(infinite)"
                            Else
                                retval &= "(" & TryFormat(.Keys(i).sendLifetimeEndTime, "hh:mm:ss MMM dd YYYY") & ")"
                            End If
                        End If
                        If IsAuthenticationKeySending(.Keys(i)) Then retval &= " [valid now]"
                    Next

                End With
            End If
            Return retval

        Catch ex As Exception
            ' Any exception while building the text is logged, and the function falls through to
            ' return String.Empty.
            NetSimLogError("cmds_show::GetShowKeyChainSpecific()", ex.ToString)

        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Concatenates the listing of every chain, each preceded by a line break, by looking each one
    ''' up by name. It returns Nothing when the router has no chains, and String.Empty if an
    ''' exception is logged.
    ''' </summary>
    Public Function GetShowKeyChain(ByRef pRouter As router_type) As String
        Try
            Dim retval As String

            For i As Integer = 1 To pRouter.key_chains_num_of
                retval &= vbCrLf & GetShowKeyChainSpecific(pRouter, pRouter.key_chains(i).keychainName)
            Next

            Return retval

        Catch ex As Exception
            NetSimLogError("cmds_show::GetShowKeyChain()", ex.ToString)

        End Try
        Return String.Empty
    End Function




End Module
End Namespace
