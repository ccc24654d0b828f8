Imports System.Security.Cryptography

''' <summary>
''' Machine-specific values the product's services ask for.
''' </summary>
Public NotInheritable Class NativeMethods

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Identifies this machine to the services: the same on one machine, different between
    ''' machines.
    ''' </summary>
    Public Shared Function getUniqueKey() As Byte()
        Using sha As SHA1 = SHA1.Create()
            Return sha.ComputeHash(Text.Encoding.UTF8.GetBytes(Environment.MachineName))
        End Using
    End Function

End Class
