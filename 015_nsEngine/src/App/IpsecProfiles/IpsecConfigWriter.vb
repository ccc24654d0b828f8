' Renders a profile back into running-config text: a header line, then optional description and
' transform-set lines.
Imports System.Text

Namespace App.IpsecProfiles
    Friend Module IpsecConfigWriter

        ''' <summary>
        ''' Builds the running-config text of a profile.
        ''' </summary>
        Public Function BuildConfig(ByVal profile As ProfileBase) As String
            Dim builder As New StringBuilder()
            builder.AppendFormat("crypto ipsec profile {0}", profile.Name).AppendLine()
            If Not String.IsNullOrEmpty(profile.Description) Then
                builder.AppendFormat(" description {0}", profile.Description).AppendLine()
            End If
            ' Example: sets A and B give " set transform-set A B"; an empty list emits no line, as
            ' an empty or null description does above.
            If profile.TransformSets.Count() > 0 Then
                builder.AppendFormat(" set transform-set {0}", Join(profile.TransformSets.ToArray(), " ")).AppendLine()
            End If
            Return builder.ToString()
        End Function

    End Module
End Namespace
