' Pairs a banked LSA with the tick count OspfLsaPacer ages toward release.
Option Strict Off
Option Explicit On

Imports log4net
Namespace nsEngine
<System.Runtime.InteropServices.ProgIdAttribute("OspfLsaSlot_NET.OspfLsaSlot")> Friend Class OspfLsaSlot
    Public Lsa As IOspfLsa
    Public Age As Integer
End Class
End Namespace
