Imports Selnero.Shared.Common
Imports NetSim.Shell
Imports NetSim.Caching

Namespace Caching
''' <summary>
''' Each helper builds one statement and stores it in the shared cacher. Username and Email are both
''' set from user.Email. Any exception, including a Nothing user, is logged and swallowed so
''' tracking never interrupts the user's action.
''' </summary>
Module Helpers

    ''' <summary>
    ''' Logs an attempted event.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="labName">The name of the lab.</param>
    ''' <param name="labPack">The labpack in which the lab lives.</param>
    Public Sub LabAttempted(user As User, labName As String, labPack As String)
        Try
            'caches each new lab that is attempted.
            Dim cache = NetSimCacher.GetInstance()
            Dim labEvent = New LabAttempted With {.Username = user.Email, .Email = user.Email, .LabName = labName, .LabPack = labPack}
            cache.Store(labEvent)

        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs a resumed event.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="labName">The name of the lab.</param>
    ''' <param name="labPack">The labpack in which the lab lives.</param>
    Public Sub LabResumed(user As User, labName As String, labPack As String)
        Try
            Dim cache = NetSimCacher.GetInstance()
            Dim labEvent = New LabResumed With {.Username = user.Email, .Email = user.Email, .LabName = labName, .LabPack = labPack}
            cache.Store(labEvent)

        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the completion of a lab.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="labName">The name of the lab.</param>
    ''' <param name="labPack">The labpack in which the lab lives.</param>
    Public Sub LabCompleted(user As User, labName As String, labPack As String, result As Double)
        Try
            Dim cache = NetSimCacher.GetInstance()
            Dim labEvent = New LabCompleted With {.Username = user.Email, .Email = user.Email, .LabName = labName, .LabPack = labPack, .Result = result}
            cache.Store(labEvent)

        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs a search event.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="term">The term searched.</param>
    Public Sub Searched(user As User, term As String)
        Try
            'caches each search.
            Dim cache = NetSimCacher.GetInstance()
            Dim labEvent = New Searched With {.Username = user.Email, .Email = user.Email, .Term = term}
            cache.Store(labEvent)

        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs the event where the user opts out of caching from the network points window.
    ''' </summary>
    ''' <param name="user">The user.</param>
    Public Sub OptedOut(user As User)
        Try
            Dim cache = NetSimCacher.GetInstance()
            Dim labEvent = New OptedOut With {.Username = user.Email, .Email = user.Email}
            cache.Store(labEvent)
            ' Uploads right after storing, so the opt-out statement is sent without waiting for
            ' automatic upload.
            Caching.NetSimCacher.GetInstance().Upload(user)

        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Logs a topology execution.
    ''' </summary>
    ''' <param name="user">The user.</param>
    ''' <param name="topologyName">The name of the run topology.</param>
    ''' <param name="topologyData">The serialized version of the network designer network to run.</param>
    Public Sub RunTopology(user As User, topologyName As String, topologyData As String)
        Try
            'caches each running of a topology.
            Dim cache = NetSimCacher.GetInstance()
            ' TopologyData is stored as given. It is base64-encoded only when converted to a
            ' statement.
            Dim labEvent = New RunTopology With {.Username = user.Email, .Email = user.Email, .TopologyName = topologyName, .TopologyData = topologyData}
            cache.Store(labEvent)

        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opened the user guide in a browser.
    ''' </summary>
    ''' <param name="user">The user.</param>
    Public Sub OpenedUserGuide(user As User)
        Try
            Dim cache = NetSimCacher.GetInstance()
            ' "UserGuide" becomes the document segment of the activity id as is, since it has no
            ' spaces to replace.
            Dim labEvent = New DocumentConsumed With {.Username = user.Email, .Email = user.Email, .DocumentName = "UserGuide"}
            cache.Store(labEvent)

        Catch ex As Exception
            Application.Logger.Error(ex)
        End Try
    End Sub

End Module
End Namespace
