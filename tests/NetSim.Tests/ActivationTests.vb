Imports System.IO
Imports System.Xml.Serialization
Imports nsEngine
Imports nsEngine.Activation

''' <summary>
''' The licence state the single-user start-up and the main window read from the SystemManager,
''' with a user folder of its own (XDG_CONFIG_HOME) and no licence file: nothing is activated.
''' </summary>
Public Class ActivationTests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "act-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _configHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _dir)
        Directory.CreateDirectory(Path.Combine(_dir, "Selnero Software", "Selnero NetSim"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _configHome)
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' A stored account with a key the licence check cannot confirm: the start-up's check leaves
    ''' the demo, no lab SKU is unlocked and the window's alert is raised.
    ''' </summary>
    <Fact>
    Public Sub StoredAccountWithUnconfirmedKeyRunsAsTheDemo()
        Dim data As New ActivationData
        data.Products.Add(New Product("KEY-1", "CIS-NS-200125-01"))
        Using writer As New StreamWriter(Path.Combine(_dir, "Selnero Software", "Selnero NetSim", "products.xml"))
            Call New XmlSerializer(GetType(ActivationData)).Serialize(writer, data)
        End Using
        Call New SystemManager().SaveCredentials("learner@example.org", "secret")

        Dim manager As New SystemManager()
        Assert.Equal("learner@example.org", manager.ActivationManager.GetUserEmail())
        Assert.Equal("secret", manager.ActivationManager.GetUserPwd())
        Assert.False(manager.CheckActivation())
        Assert.True(manager.IsDemo)
        Assert.Empty(manager.GetActivatedSkus())
        Assert.True(manager.ActivationManager.HasProducts())
    End Sub

End Class
