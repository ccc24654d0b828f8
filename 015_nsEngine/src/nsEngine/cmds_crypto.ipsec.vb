Imports App.IpsecProfiles

Namespace nsEngine
Partial Module cmds_crypto

    ''' <summary>
    ''' "show crypto ipsec sa": for each interface with a crypto map, its map tag and address, then
    ''' every security association of that map with its identities, peer and counters.
    ''' </summary>
    Function show_crypto_ipsec_sa() As String
        Dim str As New System.Text.StringBuilder
        For i As Integer = 1 To temp_router.number_of_interfaces + temp_router.number_of_Created_Interfaces
            For j As Integer = 1 To temp_router.interface(i).num_of_crypto_maps
                Dim tag As String = temp_router.interface(i).crypto_map(j)
                str.Append(vbCrLf & "interface: " & temp_router.interface(i).interface_name_pretty & vbCrLf)
                str.Append("    Crypto map tag: " & tag & ", local addr " & temp_router.interface(i).ip_Address & vbCrLf)
                For k As Integer = 1 To temp_router.crypto.num_of_sa
                    With temp_router.crypto.sa(k)
                        If .crypto_map <> tag Then Continue For
                        str.Append(vbCrLf & "   protected vrf: (none)" & vbCrLf)
                        str.Append("   local  ident (addr/mask/prot/port): (" & .local_ident & "/" & .local_mask & "/0/0)" & vbCrLf)
                        str.Append("   remote ident (addr/mask/prot/port): (" & .remote_ident & "/" & .remote_mask & "/0/0)" & vbCrLf)
                        str.Append("   current_peer " & .current_peer & " port 500" & vbCrLf)
                        str.Append("     " & UCase(.acl_permit_deny) & ", flags={" & If(.acl_flags Is Nothing, "", String.Join("", .acl_flags.Where(Function(f) Not String.IsNullOrEmpty(f)).Select(Function(f) f & ","))) & "}" & vbCrLf)
                        str.Append("    #pkts encaps: " & .pkts_encaps & ", #pkts encrypt: " & .pkts_encrypt & ", #pkts digest: " & .pkts_digest & vbCrLf)
                        str.Append("    #pkts decaps: " & .pkts_decaps & ", #pkts decrypt: " & .pkts_decrypt & ", #pkts verify: " & .pkts_verify & vbCrLf)
                        str.Append("    #pkts compressed: " & .pkts_compressed & ", #pkts decompressed: " & .pkts_decompressed & vbCrLf)
                        str.Append("    #send errors " & .send_errors & ", #recv errors " & .recv_errors & vbCrLf)
                    End With
                Next k
            Next j
        Next i
        Return str.ToString()
    End Function

    ''' <summary>
    ''' "show crypto ipsec profile": each profile of the router with the SA lifetime (the
    ''' defaults when none is set) and its transform sets as "show crypto ipsec transform-set"
    ''' describes them.
    ''' </summary>
    Function show_crypto_ipsec_profile(ByRef router As router_type) As String
        Dim str As New System.Text.StringBuilder
        If router.crypto.ipsec.profiles Is Nothing Then Return String.Empty
        Dim kilobytes As Integer = If(router.crypto.ipsec.sa_lifetime.kilobytes = 0, 4608000, router.crypto.ipsec.sa_lifetime.kilobytes)
        Dim seconds As Integer = If(router.crypto.ipsec.sa_lifetime.seconds = 0, 3600, router.crypto.ipsec.sa_lifetime.seconds)
        For Each profile As IpsecProfile In router.crypto.ipsec.profiles
            str.Append("IPSEC profile " & profile.GetName() & vbCrLf)
            str.Append(vbTab & "Security association lifetime: " & kilobytes & " kilobytes/" & seconds & " seconds" & vbCrLf)
            str.Append(vbTab & "PFS (Y/N): N" & vbCrLf)
            str.Append(vbTab & "Transform sets={" & vbCrLf)
            For Each setName As String In profile.GetTransformSets()
                str.Append(vbTab & vbTab & setName & ": { ")
                For t As Integer = 1 To router.crypto.ipsec.num_of_tranform_sets
                    With router.crypto.ipsec.transform_sets(t)
                        If .Name <> setName Then Continue For
                        If .ah <> "" Then str.Append("ah-" & .ah & " ")
                        For Each esp As String In .esp
                            If Not String.IsNullOrEmpty(esp) Then str.Append("esp-" & esp & " ")
                        Next
                    End With
                Next t
                str.Append("} ," & vbCrLf)
            Next
            str.Append(vbTab & "}" & vbCrLf & vbCrLf)
        Next
        Return str.ToString()
    End Function

End Module
End Namespace
