Imports System.DirectoryServices.AccountManagement

''' <summary>
''' Windows account look-ups made at start-up.
''' </summary>
Public NotInheritable Class UserAndGroup

    Private Sub New()
    End Sub

    Public Shared Function CurrentUser() As String
        Return Environment.UserName
    End Function

    ''' <summary>
    ''' True when the account pUser belongs to the local group pGroup of pMachine, directly or
    ''' through a nested group. An account or group that cannot be looked up gives False.
    ''' </summary>
    Public Shared Function IsMember(ByVal pUser As String, ByVal pGroup As String, ByVal pMachine As String) As Boolean
        Try
            Using lContext As New PrincipalContext(ContextType.Machine, pMachine)
                Using lGroup As GroupPrincipal = GroupPrincipal.FindByIdentity(lContext, pGroup)
                    If lGroup Is Nothing Then Return False
                    Return lGroup.GetMembers(True).Any(Function(m) String.Equals(m.SamAccountName, pUser, StringComparison.OrdinalIgnoreCase))
                End Using
            End Using
        Catch ex As PrincipalException
            Application.Logger.Warn(String.Format("Could not read the members of '{0}' on '{1}': {2}", pGroup, pMachine, ex.Message))
            Return False
        End Try
    End Function

End Class
