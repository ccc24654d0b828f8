' Takes the text before the first period of an address; for example "4a.0000.0c01.1234" yields
' "4a". The address must contain a period.
Option Strict Off
Option Explicit On
Namespace nsEngine
Module Ipx_Module

    Public Function Find_Ipx_Network(ByRef Address As String) As String

        Dim firstpart As String
        Dim ans As String

        Dim firstperiodpos As Short


        firstperiodpos = InStr(1, Address, ".")

        firstpart = Left(Address, firstperiodpos - 1)


        ans = firstpart

        Find_Ipx_Network = ans

    End Function

End Module
End Namespace
