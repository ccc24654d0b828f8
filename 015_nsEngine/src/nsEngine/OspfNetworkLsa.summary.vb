Namespace nsEngine
Partial Friend Class OspfNetworkLsa

    ''' <summary>
    ''' One row of the database summary: link ID, advertising router, age, sequence and checksum
    ''' for version 2; advertising router, age, sequence and the DR's interface ID for version 3.
    ''' </summary>
    Private Function IOspfLsa_ShowSummary(Optional ByVal pIndention As String = "", Optional pOspfVersion As OspfProtocol.eOspfVersion = OspfProtocol.eOspfVersion.Version2) As String Implements IOspfLsa.ShowSummary
        If pOspfVersion = OspfProtocol.eOspfVersion.Version2 Then
            Return pIndention &
                CommonString.FormatString(mLsaHeader.LSID.ToString_Renamed(), 16, "Left", " ") &
                CommonString.FormatString(mLsaHeader.AdvertisingRouter.ToString_Renamed(), 16, "Left", " ") &
                CommonString.FormatString(CType(mLsaHeader.LSAge, String), 12, "Left", " ") &
                CommonString.FormatString(mLsaHeader.SequenceNumberToString(), 11, "Left", " ") &
                mLsaHeader.Checksum
        Else
            Return pIndention &
                CommonString.FormatString(mLsaHeader.AdvertisingRouter.ToString_Renamed(), 16, "Left", " ") &
                CommonString.FormatString(CType(mLsaHeader.LSAge, String), 12, "Left", " ") &
                CommonString.FormatString(mLsaHeader.SequenceNumberToString(), 11, "Left", " ") &
                CommonString.FormatString(CStr(InterfaceID), 13, "Left", " ") &
                "None"
        End If
    End Function

End Class
End Namespace
