Imports System.IO
Imports System.Threading
Imports System.Xml.Serialization
Imports NetSim.Activation.UI.Model
Imports NetSim.Activation.UI.ViewModel
Imports nsEngine.Activation

''' <summary>
''' The wizard's steps through ActivationWizardProcessor over the SystemManager, with the licence
''' stand-in refusing every activation. Each test has a user folder of its own (XDG_CONFIG_HOME)
''' whose products file holds one saved product, KEY-1, that the licence check did not match.
''' </summary>
Public Class ActivationWizardTests
    Implements IClassFixture(Of LicenseServerFixture), IDisposable

    Private ReadOnly _manager As nsEngine.SystemManager
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "act-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _configHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")

    Public Sub New(ByVal server As LicenseServerFixture)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _dir)
        Dim userPath As String = Path.Combine(_dir, "Selnero Software", "Selnero NetSim")
        Directory.CreateDirectory(userPath)
        Dim data As New ActivationData
        data.Products.Add(New Product("KEY-1", "CIS-NS-200125-01"))
        Using writer As New StreamWriter(Path.Combine(userPath, "products.xml"))
            Call New XmlSerializer(GetType(ActivationData)).Serialize(writer, data)
        End Using
        _manager = New nsEngine.SystemManager()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _configHome)
        Directory.Delete(_dir, True)
    End Sub

    Private Class NoProxy
        Implements IConfigureProxyHandler
        Public Sub ShowProxyWindow() Implements IConfigureProxyHandler.ShowProxyWindow
        End Sub
    End Class

    Private Function NewWizard() As ActivationWizardProcessor
        Return New ActivationWizardProcessor(_manager, New NoProxy, False)
    End Function

    ''' <summary>Runs a step and waits for the ActivationFinished it ends with.</summary>
    Private Shared Function Finish(ByVal wizard As ActivationWizardProcessor, ByVal [step] As Action) As ActivationFinishedEventArgs
        Dim result As ActivationFinishedEventArgs = Nothing
        Dim done As New ManualResetEvent(False)
        AddHandler wizard.ActivationFinished, Sub(sender, e)
                                                  result = e
                                                  done.Set()
                                              End Sub
        [step]()
        Assert.True(done.WaitOne(60000))
        Return result
    End Function

    <Fact>
    Public Sub WizardGoesFromUsageModeToCredentialsAndBack()
        Dim wizard = NewWizard()
        Assert.IsType(Of UsageModeViewModel)(wizard.CurrentScreen)
        Assert.False(wizard.CanExecutePrevious())
        wizard.UsageMode = UsageMode.Full
        wizard.ExecuteNext()
        Assert.IsType(Of InitialCredentialsViewModel)(wizard.CurrentScreen)
        wizard.ExecutePrevious()
        Assert.IsType(Of UsageModeViewModel)(wizard.CurrentScreen)
    End Sub

    ''' <summary>Online, the keys screen waits for the account's keys; offline it does not.</summary>
    <Fact>
    Public Sub KeysScreenWaitsForThePrefetchOnlyOnline()
        Dim wizard = NewWizard()
        Dim keys As New ActivateKeysViewModel(wizard)
        Assert.False(keys.CanContinue())
        wizard.ActivationMode = ActivationMode.Offline
        Assert.True(keys.CanContinue())
    End Sub

    ''' <summary>
    ''' The service knows no account. The credentials are saved all the same (an offline request
    ''' goes by them) and the prefetch ends, with no keys, so the keys screen is not left waiting.
    ''' </summary>
    <Fact>
    Public Sub RefusedCredentialsAreSavedAndThePrefetchEndsEmpty()
        Dim wizard = NewWizard()
        Dim fetched As PrefetchKeysFinishedEventArgs = Nothing
        Dim done As New ManualResetEvent(False)
        AddHandler wizard.PrefetchKeysFinished, Sub(sender, e)
                                                    fetched = e
                                                    done.Set()
                                                End Sub
        wizard.EmailAddress = "ann@example.com"
        Assert.False(wizard.IsValidCredentials())
        Assert.True(done.WaitOne(60000))
        Assert.Empty(fetched.Keys)
        Assert.True(wizard.PrefetchKeysComplete)
        Assert.Equal("ann@example.com", _manager.ActivationManager.Username)
    End Sub

    <Fact>
    Public Sub RefusedOnlineActivationLeavesTheKeyFailedAndTheProgramInDemo()
        Dim wizard = NewWizard()
        Dim key As ActivationKey = wizard.ActivationKeys.Single()
        Assert.Equal("KEY-1", key.Key)
        Assert.Equal(ActivationKey.ActivationKeyState.Failed, key.Status)
        Dim result = Finish(wizard, AddressOf wizard.ActivateKeys)
        Assert.False(result.IsActivated)
        Assert.Equal(ActivationMode.Online, result.ActivationMode)
        Assert.Equal(ActivationKey.ActivationKeyState.Failed, key.Status)
        Assert.True(_manager.IsDemo)
    End Sub

    <Fact>
    Public Sub DemoActivationIsRefused()
        Dim wizard = NewWizard()
        Assert.False(Finish(wizard, AddressOf wizard.ActivateDemo).IsActivated)
        Assert.True(_manager.IsDemo)
    End Sub

    ''' <summary>
    ''' No product key ships, so the request cannot be written and the wizard stays at creating
    ''' it; a file loaded as the answer activates nothing.
    ''' </summary>
    <Fact>
    Public Sub OfflineRequestIsNotWrittenAndLoadingANonAnswerIsRefused()
        Dim wizard = NewWizard()
        wizard.ActivationMode = ActivationMode.Offline
        wizard.CreateRequest()
        Assert.Equal(ManualActivationStage.CreateRequest, wizard.ManualActivationStage)
        Dim result = Finish(wizard, Sub() wizard.LoadRequest(Path.Combine(_dir, "Selnero Software", "Selnero NetSim", "products.xml")))
        Assert.False(result.IsActivated)
        Assert.Equal(ActivationMode.Offline, result.ActivationMode)
        Assert.True(_manager.IsDemo)
    End Sub

    <Fact>
    Public Sub RemovedFailedKeyIsDroppedFromTheProductsFile()
        Dim wizard = NewWizard()
        wizard.RemoveFailedKey(wizard.ActivationKeys.Single())
        Assert.Empty(wizard.ActivationKeys)
        Assert.Empty(New nsEngine.SystemManager().ActivationManager.UnmatchedProducts)
    End Sub

    ''' <summary>What the activate window reads of a refused run: the key it sent failed.</summary>
    <Fact>
    Public Sub RefusedKeyOfTheActivateWindowIsListedAsFailed()
        Dim result = _manager.ActivateProductKeys(New List(Of Product) From {New Product With {.Key = "KEY-2"}})
        Assert.False(result.IsSuccess)
        Assert.Equal({"KEY-2"}, result.FailedActivations)
    End Sub
End Class
