Imports System.ComponentModel
Imports nsEngine.Activation

Namespace nsEngine
    ''' <summary>
    ''' The program's way into the engine: it sets up the user path, runs the licence check through
    ''' Licensing.ActivationManager (licence-server client mode with "/LIC"), fronts the activation
    ''' calls of the user interface and creates the one clsMain.
    ''' </summary>
    Public Class SystemManager
        Public Const LicenseServerArgument As String = "/LIC"

        Private mActivationManager As Licensing.ActivationManager
        Private mActivation As CytaFen.Activation
        Private mProxy As CytaFen.Proxy
        Private mEngine As clsMain

        Public Sub New()
            Me.New(String.Empty)
        End Sub

        ''' <summary>
        ''' pArguments holding "/LIC" starts the licence-server client; anything else is the
        ''' single-user licence check on the files under the user path.
        ''' </summary>
        Public Sub New(ByVal pArguments As String)
            gblUserPath = String.Concat(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "\Selnero Software\Selnero NetSim\")
            IO.Directory.CreateDirectory(gblUserPath)
            gblLicenseServerMode = pArguments IsNot Nothing AndAlso pArguments.ToUpperInvariant().Contains(LicenseServerArgument)

            If gblLicenseServerMode Then
                mActivationManager = New Licensing.ActivationManager(Licensing.ActivationManager.StartupMode.LicenseServer, String.Empty)
            Else
                mActivationManager = New Licensing.ActivationManager(Licensing.ActivationManager.StartupMode.Normal, String.Concat(gblUserPath, "products.xml"))
            End If
            mActivation = If(mActivationManager.Activation, New CytaFen.Activation)
            mProxy = New CytaFen.Proxy With {.Method = CytaFen.Activation.ProxyMethodEnum.Direct}

            mActivationManager.RunActivationCheck()
            DemoMode = IsDemo
        End Sub

        ''' <summary>The licence check and product list the activation wizard works on.</summary>
        Public ReadOnly Property ActivationManager As Licensing.ActivationManager
            Get
                Return mActivationManager
            End Get
        End Property

        ''' <summary>
        ''' Loads the answer to an offline activation request: "success" or the error text.
        ''' </summary>
        Public Function LoadOfflineActivation(ByVal pPath As String) As String
            Dim result As String = mActivationManager.LoadOfflineActivation(pPath)
            DemoMode = IsDemo
            Return result
        End Function

        ''' <summary>The activation service client the licence check uses.</summary>
        Public ReadOnly Property Activation As CytaFen.Activation
            Get
                Return mActivation
            End Get
        End Property

        Public ReadOnly Property ProductVersion As ProductVersionType
            Get
                Return SingleProductVersion
            End Get
        End Property

        Public ReadOnly Property IsDemo As Boolean
            Get
                Return SingleProductVersion = ProductVersionType.DEMO
            End Get
        End Property

        ''' <summary>
        ''' True when only a restricted course edition is activated (no full product).
        ''' </summary>
        Public ReadOnly Property IsDalnoDexRestricted As Boolean
            Get
                Return DalnoDexRestrictedVersion <> ProductCatalog.Priority.Low
            End Get
        End Property

        ''' <summary>
        ''' The one engine instance; created on first request.
        ''' </summary>
        Public Function GetNetSimInstance() As clsMain
            If mEngine Is Nothing Then
                mEngine = New clsMain
            End If
            Return mEngine
        End Function

        ''' <summary>
        ''' The object engine timers and events are marshalled through (the UI dispatcher).
        ''' </summary>
        Public Sub SetGlobalSynchronizingObject(ByVal pSynchronizingObject As ISynchronizeInvoke)
            GlobalSynchronizingObject = pSynchronizingObject
            If mEngine IsNot Nothing AndAlso mEngine.Timer1 IsNot Nothing Then
                mEngine.Timer1.SynchronizingObject = pSynchronizingObject
            End If
        End Sub

        ''' <summary>
        ''' Loads the command grammar for the product the licence check left (the demo grammar
        ''' while in demo mode).
        ''' </summary>
        Public Sub InitializeParser()
            init_variables()
            cparse = New Parser_Class
        End Sub

        ''' <summary>
        ''' Keeps the proxy settings and hands them to the activation client: a manual proxy is
        ''' "address:port" with its credentials; any other method clears the activation proxy.
        ''' </summary>
        Public Sub SetProxy(ByVal pMethod As CytaFen.Activation.ProxyMethodEnum, ByVal pAddress As String, ByVal pPort As String, ByVal pUserName As String, ByVal pPassword As String, ByVal pDomain As String)
            mProxy = New CytaFen.Proxy With {.Method = pMethod, .Address = pAddress, .Port = pPort, .UserName = pUserName, .UserPass = pPassword, .Domain = pDomain}
            If pMethod = CytaFen.Activation.ProxyMethodEnum.Manual AndAlso Not String.IsNullOrEmpty(pAddress) Then
                Dim host As String = If(String.IsNullOrEmpty(pPort), pAddress, String.Concat(pAddress, ":", pPort))
                mActivation.SetProxy(host, pUserName, pPassword, pDomain, "")
            Else
                mActivation.Clear_Proxy()
            End If
        End Sub

        ''' <summary>
        ''' A copy of the proxy settings last set (direct when none were set).
        ''' </summary>
        Public Function GetProxy() As CytaFen.Proxy
            Return New CytaFen.Proxy With {.Method = mProxy.Method, .Address = mProxy.Address, .Port = mProxy.Port, .UserName = mProxy.UserName, .UserPass = mProxy.UserPass, .Domain = mProxy.Domain}
        End Function

        Public Function ActivateProductKeys(ByVal pProducts As List(Of Product)) As ActivationResultArgs
            Dim result As ActivationResultArgs = mActivationManager.ActivateProducts(pProducts)
            DemoMode = IsDemo
            Return result
        End Function

        ''' <summary>
        ''' False when an activated product needs a higher product version than is activated.
        ''' </summary>
        Public Function ValidateProductKeys() As Boolean
            Return mActivationManager.CanUseCommandSet()
        End Function

        Public Function ValidateCredentials(ByVal pEmail As String, ByVal pPassword As String) As Boolean
            Return mActivationManager.IsSelneroAccountValid(pEmail, pPassword)
        End Function

        Public Function SaveCredentials(ByVal pEmail As String, ByVal pPassword As String) As Boolean
            Return mActivationManager.SetCredentials(pEmail, pPassword) AndAlso mActivationManager.SaveProductFile()
        End Function

        ''' <summary>
        ''' True when the licence check left a licensed (non-demo) primary product.
        ''' </summary>
        Public Function IsPrimaryLicenseKeyValid() As Boolean
            Return Not IsDemo
        End Function
    End Class
End Namespace
