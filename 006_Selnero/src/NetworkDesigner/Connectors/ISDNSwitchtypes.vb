' Groups string constants naming ISDN switch types, each a lowercase hyphenated name starting with
' "basic-", shared without any instance state.
Namespace NetworkDesigner.Connectors
Public Class ISDNSwitchTypes
    ''' <steriotype>Base ISDN</steriotype>
    Public Const basic_ni As String = "basic-ni"
    Public Const basic_1trs As String = "basic-1trs"
    Public Const basic_5ess As String = "basic-5ess"
    Public Const basic_dms100 As String = "basic-dms100"
    Public Const basic_net3 As String = "basic-net3"
    Public Const basic_ts013 As String = "basic-ts013"
    Public Const basic_ntt As String = "basic-ntt"
    Public Const basic_vn3 As String = "basic-vn3"

End Class
End Namespace
