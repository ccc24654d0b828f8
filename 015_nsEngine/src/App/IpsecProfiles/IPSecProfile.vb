Imports Api

Namespace App.IpsecProfiles
#Region "Profile"
    ''' <summary>
    ''' The state of a "crypto ipsec profile" entered on the command line.
    ''' </summary>
    Friend Class IpsecProfile
        Inherits ProfileBase

        Public Event ErrorOccurred As EventHandler(Of MessageEventArgs)

        ''' <summary>
        '''  Name of profile
        ''' </summary>
        Private _name As String

        ''' <summary>
        ''' User entered description command string.
        ''' </summary>
        Private _description As String

        ''' <summary>
        ''' User entered set transform-set commands
        ''' </summary>
        Private _transformSets As List(Of String)

        Public Function GetName() As String
            Return _name
        End Function

        Public Function GetDescription() As String
            Return _description
        End Function

        Public Function GetTransformSets() As IEnumerable(Of String)
            Return _transformSets
        End Function

        ''' <summary>
        ''' Throws ArgumentNullException for an empty name as well as a null one. The transform-set
        ''' list starts empty.
        ''' </summary>
        Public Sub New(ByVal name As String)

            If String.IsNullOrEmpty(name) Then
                Throw New ArgumentNullException("name")
            End If

            _name = name
            _transformSets = New List(Of String)()
        End Sub

        ''' <summary>
        ''' Applies a set transform-set command to the profile.
        ''' </summary>
        ''' <param name="request"></param>
        ''' <remarks></remarks>
        Public Sub ApplyUpdate(ByVal request As ProfileUpdateRequest)

            ' A negated command clears every set and ignores any names it carries.
            If request.Negated Then
                _transformSets.Clear()
            Else
                ' All names are checked before anything changes. One unknown set rejects the whole
                ' command and keeps the previous sets.
                For Each setName As String In request.TransformSetNames
                    If Not request.Catalog.TransformSetExists(setName) Then
                        ' The command should be rejected if any of the parsed transform sets do not exist.
                        OnError(String.Format("%Error: transform set with tag ""{0}"" does not exist.", setName))
                        Return
                    End If
                Next

                ' Replaces rather than appends. Duplicate names are kept as given.
                _transformSets.Clear()
                _transformSets.AddRange(request.TransformSetNames)
            End If
        End Sub

        ''' <summary>
        ''' With no handler attached to ErrorOccurred, the message is dropped.
        ''' </summary>
        Protected Overridable Sub OnError(ByVal message As String)
            RaiseEvent ErrorOccurred(Me, New MessageEventArgs(message))
        End Sub

        ''' <summary>
        '''  Removes the Transform Set from the profile when it is removed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Public Sub OnTransformSetDeleted(ByVal sender As Object, ByVal e As TransformSetEventArgs)
            ' Removes every matching name, and does nothing if the profile doesn't use
            ' that set.
            _transformSets.RemoveAll(Function(n) String.Equals(n, e.TransformSet.Name))
        End Sub
    End Class
#End Region
End Namespace
