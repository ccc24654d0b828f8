' Carries data into IpsecProfile: TransformSetEventArgs delivers a deleted set whose Name
' OnTransformSetDeleted removes, and ProfileUpdateRequest drives ApplyUpdate.
Imports Api

Namespace App.IpsecProfiles
#Region "CtrlData"
    Friend Class TransformSetEventArgs
        Inherits EventArgs
        Public Sub New(ByVal transformSetType As nsEngine.[global].transform_set_type)
            Me.TransformSet = transformSetType
        End Sub

        Public Property TransformSet As nsEngine.[global].transform_set_type
    End Class

    Friend Class ProfileEventArgs
        Inherits EventArgs
        Public Sub New(ByVal ownerProfile As IpsecProfile)
            Me.Profile = ownerProfile
        End Sub

        Public Property Profile As IpsecProfile
    End Class

    Friend Class ProfileUpdateRequest
        Inherits NegatableFlag
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Ignored when Negated; otherwise every name must pass Catalog.TransformSetExists or the
        ''' profile keeps its old list.
        ''' </summary>
        Public Property TransformSetNames As List(Of String)
        Public Property Catalog As ICommandHost
    End Class

#End Region
End Namespace
