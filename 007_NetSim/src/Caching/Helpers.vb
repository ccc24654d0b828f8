Imports NetSim.Caching

Namespace Caching
''' <summary>
''' Object that connections NetSim Caching helpers and Selnero.OfflineDataCache
''' </summary>
Module Helpers

    ''' <summary>
    ''' Call this when the user runs a lab
    ''' </summary>
    Public Sub LabAttempted(ByVal user As User, ByVal labName As String, ByVal labPack As String)
        ' Each helper catches and logs its own exceptions, so recording an event never interrupts
        ' the user action that triggered it.
        Try
            Dim cacher As NetSimCacher = NetSimCacher.GetInstance
            ' Username and Email both take the user's email, so the two fields always carry the
            ' same value.
            Dim labAttemptedStatement As New LabAttempted() With
                {
                    .Username = user.Email,
                    .Email = user.Email,
                    .LabName = labName,
                    .LabPack = labPack
                }
            cacher.Store(labAttemptedStatement)
        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Call this when the user resumes a lab that they had on suspension
    ''' </summary>
    Public Sub LabResumed(ByVal user As User, ByVal labName As String, ByVal labPack As String)
        Try
            Dim cacher As NetSimCacher = NetSimCacher.GetInstance
            ' LabResumed inherits LabName and LabPack from LabAttempted.
            Dim labResumedStatement As New LabResumed() With
                {
                    .Username = user.Email,
                    .Email = user.Email,
                    .LabName = labName,
                    .LabPack = labPack
                }
            cacher.Store(labResumedStatement)
        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Call this when user finishes running a lab
    ''' </summary>
    ''' <param name="result">The 0-1 value of how they did on the lab.</param>
    Public Sub LabCompleted(ByVal user As User, ByVal labName As String, ByVal labPack As String, ByVal result As Double)
        Try
            Dim cacher As NetSimCacher = NetSimCacher.GetInstance
            Dim labCompletedStatement As New LabCompleted() With
                {
                    .Username = user.Email,
                    .Email = user.Email,
                    .LabName = labName,
                    .LabPack = labPack,
                    .Result = result
                }
            cacher.Store(labCompletedStatement)
        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Call this when the user searches for something
    ''' </summary>
    Public Sub Searched(ByVal user As User, ByVal term As String)
        Try
            Dim cacher As NetSimCacher = NetSimCacher.GetInstance
            Dim searchedStatement As New Searched() With
                {
                    .Username = user.Email,
                    .Email = user.Email,
                    .Term = term
                }
            cacher.Store(searchedStatement)
        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Call this when the user opts-out of the User Experience Caching
    ''' </summary>
    Public Sub OptedOut(ByVal user As User)
        Try
            Dim cacher As NetSimCacher = NetSimCacher.GetInstance
            Dim optedOutStatement As New OptedOut() With
                {
                    .Username = user.Email,
                    .Email = user.Email
                }
            ' The opt-out statement is stored before the upload so it goes out in the same final
            ' batch.
            cacher.Store(optedOutStatement)
            'upload everything
            NetSimCacher.GetInstance.Upload(user)
        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Call when the user runs a topology using the NetSim GUI Engine
    ''' </summary>
    Public Sub RunTopology(ByVal user As User, ByVal topologyName As String, ByVal topologyData As String)
        Try
            Dim cacher As NetSimCacher = NetSimCacher.GetInstance
            ' TopologyData is later Base64 encoded into the statement, so larger topologies
            ' produce larger cached and uploaded statements.
            Dim runTopology As New RunTopology() With
                {
                    .Username = user.Email,
                    .Email = user.Email,
                    .TopologyName = topologyName,
                    .TopologyData = topologyData
                }
            cacher.Store(runTopology)
        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Call when the user opens the user guide.
    ''' </summary>
    Public Sub OpenedUserGuide(ByVal user As User)
        Try
            Dim Caching As NetSimCacher = NetSimCacher.GetInstance
            Dim DC As New DocumentConsumed With {
                .Username = user.Email,
                .Email = user.Email,
                .DocumentName = "UserGuide"
            }
            Caching.Store(DC)
        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

End Module
End Namespace
