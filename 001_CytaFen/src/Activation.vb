Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Xml.Linq
Imports System.Xml.Serialization
Imports log4net
Imports Selnero.Shared

''' <summary>
''' Activation and licensing for the programs. Talks to the NetsimAccess service (account check,
''' activation, version file, timed licence, content authorisation, command set and its licence)
''' through the proxy set here, and reads the local licence files the service issues.
''' The files the service issues (version.xml.enc, mscon43.lic, time.lic, offline packages) are
''' XML encrypted with the product's key, which does not ship: none is read or written (see Crypt).
''' mscon43.dll, the command set, is stored as it arrives.
''' </summary>
Public Class Activation
    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(Activation))

    Private _proxy As IWebProxy
    Private _service As NetsimAccess.NetsimAccess

    Public Enum ProxyMethodEnum
        Auto = 0
        Manual = 1
        Direct = 2
    End Enum

    ''' <summary>Answers of ValidateSelneroAccount, and the outcome of one activation.</summary>
    Public Enum NetsimActivationResponseCodes
        ValidAccount = 1
        AccountNotVerified = 2
        AccountNotFound = 3
        UnspecifiedError = 6
    End Enum

    Public Enum TimedLicenseFileCodes
        ValidLicense = 1
        OfflinePeriodExpired = 2
        GraceExceeded = 3
        FileError = 4
    End Enum

#Region "Proxy"
    ''' <summary>
    ''' An empty address clears the proxy. With a path, the settings are also saved there as the
    ''' proxy.xml that TrySetupProxyMode reads.
    ''' </summary>
    Public Function SetProxy(ByVal address As String, ByVal userName As String, ByVal password As String, ByVal domain As String, ByVal pathToProxySettingsXML As String) As Boolean
        Try
            If String.IsNullOrEmpty(address) Then
                Clear_Proxy()
            Else
                UseProxy(NetworkOperation.loadProxySettings(address, userName, password, domain))
            End If
            If Not String.IsNullOrEmpty(pathToProxySettingsXML) Then
                NetworkOperation.saveProxySettings(pathToProxySettingsXML, address, userName, password, domain, False)
            End If
            Return True
        Catch ex As Exception
            log.Info("Could not set proxy: " & ex.Message)
            Return False
        End Try
    End Function

    Public Function Set_Proxy(ByVal address As String, ByVal userName As String, ByVal password As String, ByVal domain As String, ByVal pathToProxySettingsXML As String) As Boolean
        Return SetProxy(address, userName, password, domain, pathToProxySettingsXML)
    End Function

    Public Sub Clear_Proxy()
        UseProxy(Nothing)
    End Sub

    ''' <summary>Nothing means a direct connection.</summary>
    Private Sub UseProxy(ByVal value As IWebProxy)
        _proxy = value
        If _service IsNot Nothing Then _service.Proxy = value
    End Sub

    Public Function IsProxySettingsFileAvailable(ByVal pathToProxySettingsXML As String) As Boolean
        Return File.Exists(pathToProxySettingsXML) AndAlso NetworkOperation.loadProxySettings(pathToProxySettingsXML) IsNot Nothing
    End Function

    Public Function TrySetupProxyMode(ByVal pathToProxySettingsXML As String) As Boolean
        Dim p As WebProxy = NetworkOperation.loadProxySettings(pathToProxySettingsXML)
        If p Is Nothing Then Return False
        UseProxy(p)
        Return True
    End Function

    ''' <summary>Closes the service client; the next call opens a new one.</summary>
    Public Sub TryShutdownProxyClient()
        If _service IsNot Nothing Then
            _service.Abort()
            _service.Dispose()
            _service = Nothing
        End If
    End Sub

    ''' <summary>True when the Helpers service answers through the current proxy.</summary>
    Public Function IsInternetConnected() As Boolean
        Return NetworkOperation.testProxySettings(_proxy)
    End Function

    Public Function Can_Check_For_Updates() As Boolean
        Return IsInternetConnected()
    End Function

    Public Function ableToConnectToSelneroServers() As Boolean
        Return IsInternetConnected()
    End Function

    ''' <summary>Tests a proxy typed by the user (address with port, credentials).</summary>
    Public Function TestProxy(ByVal address As String, ByVal userName As String, ByVal password As String, ByVal domain As String) As Boolean
        Try
            Return NetworkOperation.testProxySettings(NetworkOperation.loadProxySettings(address, userName, password, domain))
        Catch ex As Exception
            log.Info(ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "Account and activation"
    Public Function SelneroAccount(ByVal userName As String, ByVal password As String, ByVal productIdentifier As String) As NetsimActivationResponseCodes
        Return CType(Service.ValidateSelneroAccount(userName, password, productIdentifier), NetsimActivationResponseCodes)
    End Function

    ''' <summary>The products the service lists as activated for this account.</summary>
    Public Function GetProductInfo(ByVal userName As String, ByVal password As String, ByVal netsimVersionNumber As String) As List(Of ProductInfo)
        Dim products As New List(Of ProductInfo)
        Dim reply() As Byte = Service.getUsersActivatedStandAloneProducts(userName, password, netsimVersionNumber)
        If reply IsNot Nothing AndAlso reply.Length > 0 Then
            For Each p As ProductInfo In ReadProducts(XElement.Parse(Text.Encoding.UTF8.GetString(Crypt(reply, False))))
                products.Add(p)
            Next
        End If
        Return products
    End Function

    ''' <summary>The products of a version.xml.enc.</summary>
    Public Function GetProductInfo(ByVal pathToVersionFile As String) As ArrayList
        Return ReadProducts(ReadEncryptedXml(pathToVersionFile))
    End Function

    ''' <summary>
    ''' Activates each ActivationData with the service. A reply the service leaves empty counts as
    ''' not activated (UnspecifiedError).
    ''' </summary>
    Public Function UpdateVersion(ByVal activationDatas As ArrayList) As ArrayList
        Dim responses As New ArrayList
        Dim ws As NetsimAccess.NetsimAccess = Service
        For Each data As ActivationData In activationDatas
            Dim reply() As Byte = ws.activateProductNonBEE(ToXml(data), UniqueKey)
            Dim r As ActivationResponse = Nothing
            If reply IsNot Nothing AndAlso reply.Length > 0 Then
                r = CType(New XmlSerializer(GetType(ActivationResponse)).Deserialize(New MemoryStream(reply)), ActivationResponse)
            End If
            If r Is Nothing Then
                r = New ActivationResponse With {.ActivationKey = data.ActivationKey, .ProductSku = data.ProductSku, .ResponseCode = NetsimActivationResponseCodes.UnspecifiedError}
            End If
            responses.Add(r)
        Next
        Return responses
    End Function

    ''' <summary>Asks the service for the version file of these activations and saves it.</summary>
    Public Function UpdateVersionFileFromOnline(ByVal activationDatas As ArrayList, ByVal pathToVersionFile As String) As Boolean
        Dim list As ActivationData() = CType(activationDatas.ToArray(GetType(ActivationData)), ActivationData())
        Return SaveIssued(Service.RetrieveVersionXmlFile(ToXml(list), UniqueKey), pathToVersionFile)
    End Function

    ''' <summary>
    ''' The value named valueName of the product that holds this activation key, in a
    ''' version.xml.enc or products file.
    ''' </summary>
    Public Function GetFromDatStringDecrypted(ByVal pathToFile As String, ByVal valueName As String, ByVal activationKey As String) As String
        Return ProductValue(pathToFile, "activationkey", activationKey, valueName)
    End Function

    ''' <summary>The value named section of the product of this product type id.</summary>
    Public Function GetAssignedSku(ByVal pathToVersionFile As String, ByVal section As String, ByVal productTypeId As String) As String
        Return ProductValue(pathToVersionFile, "type", productTypeId, section)
    End Function

    ''' <summary>
    ''' Takes an activation file the service issued for one key and makes it the version file,
    ''' when it holds that key with the given product type.
    ''' </summary>
    Public Function CreateActivationFile(ByVal pathToActivationFile As String, ByVal activationKey As String, ByVal productTypeId As String, ByVal pathToVersionFile As String) As Boolean
        Try
            If ProductValue(pathToActivationFile, "activationkey", activationKey, "type") <> productTypeId Then Return False
            File.Copy(pathToActivationFile, pathToVersionFile, True)
            Return True
        Catch ex As Exception
            log.Info(ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "Offline activation"
    ''' <summary>
    ''' Writes the offline request: account, keys and this machine's key, for the service to answer
    ''' with an offline package.
    ''' </summary>
    Public Function CreateOffLineActivationFiles(ByVal userName As String, ByVal password As String, ByVal activationKeys() As String, ByVal pathToFile As String, ByVal sku As String) As Boolean
        Try
            Dim request As New XElement("offlineactivation", New XAttribute("uniquekey", Convert.ToBase64String(UniqueKey)))
            For Each key As String In activationKeys
                request.Add(XElement.Parse(Text.Encoding.UTF8.GetString(ToXml(New ActivationData With {.Username = userName, .UserPass = password, .ActivationKey = key, .ProductSku = sku}))))
            Next
            File.WriteAllBytes(pathToFile, Crypt(Text.Encoding.UTF8.GetBytes(request.ToString()), True))
            Return True
        Catch ex As Exception
            log.Info(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the install information of this machine (its key and how it reaches the internet).
    ''' </summary>
    Public Function SaveOffLineInstallInfo(ByVal pathToFile As String, ByVal proxyAddress As String, ByVal proxyPort As String, ByVal proxyAuth As String, ByVal sku As String) As Boolean
        Try
            Dim info As New XElement("installinfo", New XAttribute("uniquekey", Convert.ToBase64String(UniqueKey)), New XAttribute("proxyaddress", If(proxyAddress, "")), New XAttribute("proxyport", If(proxyPort, "")), New XAttribute("proxyauth", If(proxyAuth, "")), New XAttribute("sku", If(sku, "")))
            File.WriteAllBytes(pathToFile, Crypt(Text.Encoding.UTF8.GetBytes(info.ToString()), True))
            Return True
        Catch ex As Exception
            log.Info(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unpacks an offline package from the service (&lt;file name="..."&gt;base64&lt;/file&gt;
    ''' items) into the folder. False when it holds no file.
    ''' </summary>
    Public Function LoadOffLineInstallInfo(ByVal pathToPackage As String, ByVal destinationFolder As String) As Boolean
        Dim count As Integer
        For Each f As XElement In ReadEncryptedXml(pathToPackage).Elements("file")
            File.WriteAllBytes(Path.Combine(destinationFolder, Path.GetFileName(CStr(f.Attribute("name")))), Convert.FromBase64String(f.Value))
            count += 1
        Next
        Return count > 0
    End Function

    ''' <summary>True when the unpacked licence fits the unpacked command set.</summary>
    Public Function LoadOffLineInstallInfo(ByVal pathToLicense As String, ByVal pathToCommandSet As String, ByVal sku As String) As Boolean
        Return validateCommandSet(pathToCommandSet, pathToLicense, sku, HashUtility.HashAlgorithmEnum.MD5)
    End Function
#End Region

#Region "Timed licence"
    ''' <summary>Fetches time.lic, which dates the last online check of the account.</summary>
    Public Function CreateTimeLicense(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal activationKey As String, ByVal pathToFile As String, ByVal showMessage As Boolean) As Boolean
        Try
            Return SaveIssued(Service.RetrieveTimedLicenseFile(userName, password, sku, activationKey, UniqueKey), pathToFile)
        Catch ex As Exception
            Return Failed(ex, showMessage)
        End Try
    End Function

    ''' <summary>
    ''' Within offlinedays of lastvalidated the licence is valid; up to gracedays the offline
    ''' period has expired; after that the grace is exceeded.
    ''' </summary>
    Public Function ValidateTimedLicense(ByVal pathToFile As String) As TimedLicenseFileCodes
        Try
            Dim lic As XElement = ReadEncryptedXml(pathToFile)
            Dim validated As Date = Date.Parse(CStr(lic.Attribute("lastvalidated")), Globalization.CultureInfo.InvariantCulture)
            If Date.Now <= validated.AddDays(CInt(lic.Attribute("offlinedays"))) Then Return TimedLicenseFileCodes.ValidLicense
            If Date.Now <= validated.AddDays(CInt(lic.Attribute("gracedays"))) Then Return TimedLicenseFileCodes.OfflinePeriodExpired
            Return TimedLicenseFileCodes.GraceExceeded
        Catch ex As Exception
            log.Info(ex.Message)
            Return TimedLicenseFileCodes.FileError
        End Try
    End Function

    ''' <summary>The day the grace period of time.lic ends.</summary>
    Public Function GetDateTimeOfflineExpiration(ByVal pathToFile As String, ByVal sku As String) As String
        Dim validated As Date = Date.Parse(GetLicenseValue(pathToFile, "lastvalidated", sku), Globalization.CultureInfo.InvariantCulture)
        Return validated.AddDays(CInt(GetLicenseValue(pathToFile, "gracedays", sku))).ToShortDateString()
    End Function
#End Region

#Region "Content and command set"
    ''' <summary>
    ''' The service's answer: 1 authorised, 2 wrong user name or password, 3 user not found,
    ''' 4 inactive key, 5 key not found, 6 unspecified error (also when the call fails).
    ''' </summary>
    Public Function IsAuthorizedForContentUpdate(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal showMessage As Boolean) As Integer
        Try
            Return Service.isAuthorizedForContent2(userName, password, UniqueKey, sku)
        Catch ex As Exception
            Failed(ex, showMessage)
            Return 6
        End Try
    End Function

    Public Function CheckCommandSetAuthorization(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal showMessage As Boolean) As Integer
        Return IsAuthorizedForContentUpdate(userName, password, sku, showMessage)
    End Function

    Public Function DownloadCommandSet(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal pathToCommandSet As String, ByVal showMessage As Boolean) As Boolean
        Try
            Dim commandSet() As Byte = Service.retrieveCommandSet(userName, password, UniqueKey, sku)
            If commandSet Is Nothing OrElse commandSet.Length = 0 Then Return False
            File.WriteAllBytes(pathToCommandSet, commandSet)
            Return True
        Catch ex As Exception
            Return Failed(ex, showMessage)
        End Try
    End Function

    ''' <summary>
    ''' Fetches mscon43.lic for the command set; the service writes the set's creation date and
    ''' hash into it.
    ''' </summary>
    Public Function DownloadCommandSetLicense(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal pathToCommandSet As String, ByVal pathToLicense As String, ByVal showMessage As Boolean) As Boolean
        Try
            Return SaveIssued(Service.RetrieveCommandSetLicenseFile(userName, password, sku, UniqueKey, GetCommandSetCreationDate(pathToCommandSet)), pathToLicense)
        Catch ex As Exception
            Return Failed(ex, showMessage)
        End Try
    End Function

    Public Function RetrieveCommandSetActivation(ByVal userName As String, ByVal password As String, ByVal sku As String, ByVal pathToCommandSet As String, ByVal pathToLicense As String, ByVal showMessage As Boolean) As Boolean
        Return DownloadCommandSetLicense(userName, password, sku, pathToCommandSet, pathToLicense, showMessage)
    End Function

    Public Function GetCommandSetCreationDate(ByVal pathToCommandSet As String) As String
        Return File.GetLastWriteTimeUtc(pathToCommandSet).ToString("s")
    End Function

    ''' <summary>
    ''' True when the licence is for this sku (an empty sku takes any) and the hash it carries
    ''' matches the command set's own.
    ''' </summary>
    Public Function validateCommandSet(ByVal pathToCommandSet As String, ByVal pathToLicense As String, ByVal sku As String, ByVal algorithm As HashUtility.HashAlgorithmEnum) As Boolean
        Dim licensed As String = GetLicenseValue(pathToLicense, "hash", sku)
        If String.IsNullOrEmpty(licensed) Then Return False
        Return HashUtility.CompareHashes(HashUtility.ComputeHash(pathToCommandSet, algorithm), Convert.FromBase64String(licensed))
    End Function

    ''' <summary>
    ''' True when the local set does not fit its licence or differs from the service's current
    ''' set (or the service gives no hash).
    ''' </summary>
    Public Function CommandSetNeedsUpdate(ByVal pathToCommandSet As String, ByVal pathToLicense As String, ByVal sku As String, ByVal algorithm As HashUtility.HashAlgorithmEnum) As Boolean
        If Not File.Exists(pathToCommandSet) OrElse Not File.Exists(pathToLicense) Then Return True
        If Not validateCommandSet(pathToCommandSet, pathToLicense, sku, algorithm) Then Return True
        Dim current() As Byte = Service.getCommandDatabaseHash(sku, algorithm = HashUtility.HashAlgorithmEnum.MD5)
        Return Not HashUtility.CompareHashes(HashUtility.ComputeHash(pathToCommandSet, algorithm), current)
    End Function
#End Region

#Region "Licence files"
    ''' <summary>
    ''' A value of an issued licence file ("" when the file is for another sku, lacks it or cannot
    ''' be read).
    ''' </summary>
    Public Function GetLicenseValue(ByVal pathToLicense As String, ByVal valueName As String, ByVal sku As String) As String
        Try
            Dim lic As XElement = ReadEncryptedXml(pathToLicense)
            If Not String.IsNullOrEmpty(sku) AndAlso Not String.Equals(CStr(lic.Attribute("sku")), sku, StringComparison.OrdinalIgnoreCase) Then Return ""
            Return If(CStr(lic.Attribute(valueName.ToLower())), "")
        Catch ex As Exception
            log.Info(ex.Message)
            Return ""
        End Try
    End Function

    Public Function IsLicenseDateValid(ByVal licenseDate As String) As Boolean
        Dim d As Date
        Return Date.TryParse(licenseDate, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) AndAlso d >= Date.Today
    End Function

    Public Function GetBuffer(ByVal fileInfo As FileInfo) As Byte()
        Return File.ReadAllBytes(fileInfo.FullName)
    End Function
#End Region

#Region "Helpers"
    Private ReadOnly Property Service() As NetsimAccess.NetsimAccess
        Get
            If _service Is Nothing Then
                _service = New NetsimAccess.NetsimAccess
                If _proxy IsNot Nothing Then _service.Proxy = _proxy
            End If
            Return _service
        End Get
    End Property

    ''' <summary>Identifies this machine to the service.</summary>
    Private Shared Function UniqueKey() As Byte()
        Return NativeMethods.getUniqueKey()
    End Function

    Private Shared Function Failed(ByVal ex As Exception, ByVal showMessage As Boolean) As Boolean
        log.Info(ex.ToString())
        If showMessage Then MsgBox(ex.Message, MsgBoxStyle.Critical)
        Return False
    End Function

    ''' <summary>Saves a file the service issued; an empty reply is a refusal.</summary>
    Private Shared Function SaveIssued(ByVal issued() As Byte, ByVal pathToFile As String) As Boolean
        If issued Is Nothing OrElse issued.Length = 0 Then Return False
        File.WriteAllBytes(pathToFile, issued)
        Return True
    End Function

    Private Shared Function ToXml(ByVal obj As Object) As Byte()
        Using ms As New MemoryStream
            Call New XmlSerializer(obj.GetType()).Serialize(ms, obj)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>No product key ships: an issued file can be neither read nor written.</summary>
    Private Shared Function Crypt(ByVal data() As Byte, ByVal encrypt As Boolean) As Byte()
        Throw New CryptographicException("No product key ships.")
    End Function

    Private Shared Function ReadEncryptedXml(ByVal pathToFile As String) As XElement
        Return XElement.Parse(Text.Encoding.UTF8.GetString(Crypt(File.ReadAllBytes(pathToFile), False)))
    End Function

    ''' <summary>
    ''' &lt;products&gt;&lt;product sku activationkey name description type activated
    ''' responsecode/&gt;...
    ''' </summary>
    Private Shared Function ReadProducts(ByVal root As XElement) As ArrayList
        Dim list As New ArrayList
        For Each p As XElement In root.Elements("product")
            list.Add(New ProductInfo(CType(CInt(p.Attribute("type")), ProductInfo.ProductTypeEnum), CStr(p.Attribute("sku")), CStr(p.Attribute("activationkey")), CStr(p.Attribute("name")), CStr(p.Attribute("description")), CBool(p.Attribute("activated")), CStr(p.Attribute("responsecode"))))
        Next
        Return list
    End Function

    Private Shared Function ProductValue(ByVal pathToFile As String, ByVal matchName As String, ByVal matchValue As String, ByVal valueName As String) As String
        For Each p As XElement In ReadEncryptedXml(pathToFile).Elements("product")
            If String.Equals(CStr(p.Attribute(matchName)), matchValue, StringComparison.OrdinalIgnoreCase) Then Return If(CStr(p.Attribute(valueName)), "")
        Next
        Return ""
    End Function
#End Region

End Class
