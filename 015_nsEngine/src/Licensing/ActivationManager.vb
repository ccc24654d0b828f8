Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports nsEngine
Imports nsEngine.Activation

Namespace Licensing
    Partial Public Class ActivationManager
        Public Enum StartupMode
            Normal = 0
            LicenseServer = 1
        End Enum

        Public Enum LicenseState
            None = 0
            Available = 5
            Unavailable = 86
            Denied = 75
        End Enum

        Private mActivatableSkus() As String = New String() {"CIS-NS-100105-01", "CIS-NS-CCNP-07", "CIS-NS-MH-100101-01", "CIS-NS-MH-200101-01", "CIS-NS-MH-200120-01", "CIS-NS-200125-01", "CIS-NS-NETSIMX-11", "CIS-NS-LP-CW-100105-01", "CIS-NS-LP-CW-200105-01", "CIS-NS-LP-CW-100101-01", "CIS-NS-LP-CW-200101-01", "CIS-NS-LP-CW-300101-01", "CIS-NS-LP-CW-300115-01", "CIS-NS-LP-CW-300135-01"}

        Private mActivation As CytaFen.Activation
        Private mActivationData As ActivationData
        Private mAvailableProducts As ReadOnlyCollection(Of Product)
        Private mUnmatchedProducts As List(Of Product)
        Private mCommonSkus As List(Of String)
        Private mProductVersion As ProductVersionType
        Private mOfflineStatus As OfflineType
        Private mErrors As List(Of Exception)
        Private mFilePath As String                         'This is the path of the currently active file
        Private mCheckCount As Integer
        Private mAffiliateId As String
        Private mLicenseClient As bosonlc.clsLicenseClient
        Private WithEvents mLsBackgroundWorker As BackgroundWorker
        Private mLicenseState As LicenseState
        Private mCancelPending As Boolean = False

        Public Sub New(ByVal pStartupMode As StartupMode, ByVal pPath As String)
            Dim data As New ActivationData

            mCommonSkus = New List(Of String)
            mCommonSkus.Add(GetSkuForVersion(ProductVersionType.CCENT))
            mCommonSkus.Add(GetSkuForVersion(ProductVersionType.CCNA))
            mCommonSkus.Add(GetSkuForVersion(ProductVersionType.CCNP))
            ' Empty active products list
            mAvailableProducts = New ReadOnlyCollection(Of Product)(New List(Of Product))
            ' Clear user products list
            mUnmatchedProducts = New List(Of Product)
            ' Clear exceptions collection
            mErrors = New List(Of Exception)
            ' Clear offline status
            mOfflineStatus = OfflineType.None

            If pStartupMode = StartupMode.LicenseServer Then
                StartLsClient()
            Else

                If String.IsNullOrEmpty(pPath) Then
                    Throw New ArgumentNullException("pPath", "Path cannot be null")
                End If

                If File.Exists(pPath) Then

                    Try
                        Using sr As New StreamReader(pPath)
                            Dim serializer As New System.Xml.Serialization.XmlSerializer(data.GetType)
                            data = CType(serializer.Deserialize(sr), ActivationData)
                            sr.Close()
                        End Using
                    Catch ex As Exception
                        LogError(String.Format("There was an error opening the product xml file '{0}'; {1}", pPath, ex.ToString), "ActivationManager::New()")
                    End Try
                End If

                mActivation = New CytaFen.Activation
                mActivationData = data
                mProductVersion = ProductVersionType.DEMO
                mUnmatchedProducts = New List(Of Product)(data.Products)
                mFilePath = pPath
            End If
        End Sub

        Public ReadOnly Property Username() As String
            Get
                If String.IsNullOrEmpty(mActivationData.Username) Then
                    Return "123456789@selnero.com"
                End If
                Return DecryptPassword(mActivationData.Username)
            End Get
        End Property

        Public ReadOnly Property Password() As String
            Get
                If String.IsNullOrEmpty(mActivationData.Password) Then
                    Return "123456789"
                End If
                Return DecryptPassword(mActivationData.Password)
            End Get
        End Property

        Public ReadOnly Property AvailableProducts() As ReadOnlyCollection(Of Product)
            Get
                Return mAvailableProducts
            End Get
        End Property

        Public ReadOnly Property UnmatchedProducts() As ReadOnlyCollection(Of Product)
            Get
                Return New ReadOnlyCollection(Of Product)(mUnmatchedProducts)
            End Get
        End Property

        Public ReadOnly Property AffiliateId As String
            Get
                Return mAffiliateId
            End Get
        End Property

        Public ReadOnly Property ProductVersion() As ProductVersionType
            Get
                Return mProductVersion
            End Get
        End Property

        Public ReadOnly Property OfflineStatus() As OfflineType
            Get
                Return mOfflineStatus
            End Get
        End Property

        Public ReadOnly Property Errors() As List(Of Exception)
            Get
                Return mErrors
            End Get
        End Property

        Public ReadOnly Property CheckCount() As Integer
            Get
                Return mCheckCount
            End Get
        End Property

        Public Function CanUseCommandSet() As Boolean
            Dim validSkus As List(Of String) = GetAvailableSkus()
            If Not validSkus.Contains("CIS-NS-LP-CW-300101-01") AndAlso Not validSkus.Contains("CIS-NS-LP-CW-300115-01") AndAlso Not validSkus.Contains("CIS-NS-LP-CW-300135-01") Then
                If Not validSkus.Contains("CIS-NS-LP-CW-200105-01") AndAlso Not validSkus.Contains("CIS-NS-LP-CW-200101-01") Then
                    If Not validSkus.Contains("CIS-NS-LP-CW-100105-01") AndAlso Not validSkus.Contains("CIS-NS-LP-CW-100101-02") Then
                        Return True
                    Else
                        Return validSkus.Contains(GetSkuForVersion(ProductVersionType.CCENT))
                    End If
                Else
                    Return validSkus.Contains(GetSkuForVersion(ProductVersionType.CCNA))
                End If
            Else
                Return validSkus.Contains(GetSkuForVersion(ProductVersionType.CCNP))
            End If
        End Function

        Public Function RemoveProduct(ByVal pProduct As Product) As Boolean
            If mActivationData.Products.Contains(pProduct) Then
                Return mActivationData.Products.Remove(pProduct) And mUnmatchedProducts.Remove(pProduct)
            End If
            Return False
        End Function

        Public Function HasProducts() As Boolean
            Return mUnmatchedProducts.Count > 0
        End Function

        Public Function SubmitActivation(ByVal pPath As String, ByVal pLccPath As String, ByVal pProxyAddress As String, ByVal pProxyPort As String, ByVal pProxyAuth As String) As Boolean
            If mActivation Is Nothing Then Return False

            If Not String.IsNullOrEmpty(pLccPath) Then
                pPath = String.Concat(pPath, ":", pLccPath)
            End If
            Return mActivation.SaveOffLineInstallInfo(pPath, pProxyAddress, pProxyPort, pProxyAuth, "")
        End Function

        Public Sub CloseConnection()
            If mActivation Is Nothing Then Return
            mActivation.TryShutdownProxyClient()
        End Sub

        Public Function IsSelneroAccountValid(ByVal pUsername As String, ByVal pPassword As String) As Boolean
            Try
                If mActivation.IsInternetConnected() Then
                    Return (mActivation.SelneroAccount(pUsername, pPassword, AffiliateId) = CytaFen.Activation.NetsimActivationResponseCodes.ValidAccount)
                End If
            Catch
                LogError("An error occurred authenticating the user's credentials.", "IsSelneroAccountValid")
            End Try
            Return False
        End Function

        Public Function FetchActivationKeys(ByVal pUsername As String, ByVal pPassword As String, ByVal pAcctVerificationCode As String, ByVal pOptions As IList(Of Product)) As Boolean
            If String.IsNullOrEmpty(pUsername) Then Return False
            If String.IsNullOrEmpty(pPassword) Then Return False
            If String.IsNullOrEmpty(pAcctVerificationCode) Then Return False
            If pOptions Is Nothing Then Return False
            Dim keys As List(Of CytaFen.ProductInfo)
            Try
                keys = mActivation.GetProductInfo(pUsername, pPassword, "11")
                For Each key As CytaFen.ProductInfo In keys
                    pOptions.Add(New Product(key.ActivationKey, CStr(key.SKU)))
                Next
            Catch ex As Exception
                LogError(String.Format("An error occured retrieving list of products for user {0}: {1}", pUsername, ex.ToString), "SetActivationKeys")
                Return False
            End Try

            Return True
        End Function

        Public Function SaveOfflineActivation(ByVal pPath As String, ByVal pProductsList As List(Of Product)) As Boolean
            Dim activationWrapper As New CytaFen.Activation
            Dim activationKeys As New List(Of String)

            For Each objProduct As Product In pProductsList
                activationKeys.Add(objProduct.Key)
            Next

            Try
                If activationWrapper.CreateOffLineActivationFiles(Username, Password, activationKeys.ToArray, pPath, "") Then
                    LogError("Offline activation files successfully created", "SaveOffLineActivation")
                    Return True
                Else
                    LogError("Failed to create offline activation files", "SaveOffLineActivation")
                End If
            Catch
            End Try
            Return False
        End Function

        Public Function LoadOfflineActivation(ByVal fileAndPath As String) As String
            Dim productTypeId As String
            Dim sErrMsg As String
            Dim bsActivation As New CytaFen.Activation
            sErrMsg = ""

            Try

                'First unpack the file
                If bsActivation.LoadOffLineInstallInfo(fileAndPath, gblUserPath) Then

                    LogError("Files unpackaged successfully", "LoadOffLineActivation")

                    'test to see if the file has expired
                    If CheckLicenseFileExpireDate(gblUserPath & "mscon43.lic", "") Then
                        LogError("License file within expiration", "LoadOffLineActivation")

                        Dim strVersion As String
                        strVersion = GetProductSKU(gblUserPath & "version.xml.enc", productTypeId)

                        If Not String.IsNullOrEmpty(strVersion) Then
                            gblProductSku = strVersion
                            LogError("Product sku set to " & strVersion, "LoadOffLineActivation")
                        Else
                            sErrMsg = "There was a problem setting the product type."
                            LogError("Error setting product sku", "LoadOffLineActivation")
                        End If


                        If bsActivation.LoadOffLineInstallInfo(
                                       gblUserPath & "mscon43.lic",
                                       gblUserPath & "mscon43.dll", ""
                        ) Then
                            LogError("Offline activation files successfully loaded", "LoadOffLineActivation")

                            ActivateProduct()

                            Return "success"
                        End If
                        sErrMsg = "An error occured while updating the license file for offline activation"
                        LogError(sErrMsg, "LoadOffLineActivation")
                    Else
                        sErrMsg = "This activation file has expired. Please generate a new one or contact customer support."
                        LogError(sErrMsg, "LoadOffLineActivation")
                    End If
                Else
                    sErrMsg = "There was an error unpackaging the files"
                    LogError(sErrMsg, "LoadOffLineActivation")
                End If
            Catch ex As Exception
                sErrMsg = "An unexpected error occured.  Please view the log for more information."

                LogError(ex.ToString, "LoadRequest(" & fileAndPath & ")")
            End Try

            Return sErrMsg
        End Function

        Public Function CheckLicenseServer() As Boolean
            If mLicenseClient IsNot Nothing Then
                Me.mLicenseState = CType(mLicenseClient.LicenseAvailable, LicenseState)
            End If
            If mLicenseClient IsNot Nothing AndAlso mLicenseState = LicenseState.Available Then
                If mLicenseClient IsNot Nothing Then
                    Return True
                Else
                    StartLsClient()
                    Return False
                End If
            Else
                mAvailableProducts = New ReadOnlyCollection(Of Product)(New System.Collections.ObjectModel.Collection(Of Product))
                SingleProductVersion = ToProductVersion("CIS-NS-DEMO-05")
                gblProductSku = GetSkuForVersion(SingleProductVersion)
                useDemoCommandSet = True
                Return False
            End If
        End Function

        Public Function RunActivationCheck() As Boolean
            Dim pathOfProductXmlFile As String = String.Concat(gblUserPath, "version.xml.enc")        'path to the encrypted version.xml
            Dim v As ProductVersionType
            Dim ret As Boolean

            If gblLicenseServerMode Then
                Return CheckLicenseServer()
            End If

            v = ProductVersionType.DEMO

            mCheckCount += 1

            Dim pi As CytaFen.ProductInfo

            If File.Exists(pathOfProductXmlFile) Then
                ' Read products from existing file
                Dim onlineProducts As ArrayList
                Try
                    onlineProducts = mActivation.GetProductInfo(pathOfProductXmlFile)
                Catch ex As Exception
                    Errors.Add(New Exception("Could not read existing version.xml.enc.", ex))
                    onlineProducts = New ArrayList
                End Try

                If Not onlineProducts Is Nothing AndAlso onlineProducts.Count > 0 Then

                    ' Create array list of ActivationData objects
                    Dim activationDatas As New ArrayList
                    For Each pinfo As CytaFen.ProductInfo In onlineProducts
                        Dim data As New CytaFen.ActivationData
                        data.Username = Username
                        data.UserPass = Password
                        data.ActivationKey = pinfo.ActivationKey
                        data.ProductSku = CStr(pinfo.SKU)
                        activationDatas.Add(data)
                    Next
                    Dim isOnline As Boolean
                    Try
                        ' Verify connectivity
                        isOnline = CheckWebConnection()
                    Catch
                        LogError("Could not determine connectivity to Internet; defaulting to offline.", "ActivationCheck")
                        isOnline = False
                    End Try

                    If isOnline Then

                        Try
                            ' Retrieve updated version.xml.enc
                            isOnline = mActivation.UpdateVersionFileFromOnline(activationDatas, pathOfProductXmlFile)
                        Catch ex As Exception
                            Errors.Add(New Exception("Could not retrieve updated version.xml.enc.", ex))
                        End Try
                    End If

                    If isOnline Then

                        LogError("Web connection made and new XML file downloaded; we're doing it live!", "ActivationCheck")

                        ' Read updated version.xml.enc
                        Dim updatedOnlineProductInfo As ArrayList
                        Try
                            updatedOnlineProductInfo = mActivation.GetProductInfo(pathOfProductXmlFile)
                        Catch ex As Exception
                            Errors.Add(New Exception("Could not read updated version.xml.enc.", ex))
                            updatedOnlineProductInfo = New ArrayList
                        End Try

                        ' First time after installation, verify updated file
                        ret = VerifiedVersionFileFromOnline(CType(onlineProducts.Clone(), ArrayList), CType(updatedOnlineProductInfo.Clone(), ArrayList))
                        If Not ret OrElse mCheckCount = 1 Then
                            SynchronizeClientProducts(updatedOnlineProductInfo)
                            SetDalnoDexVersion(updatedOnlineProductInfo)
                        End If

                        ' Retrieve highest product version
                        pi = GetPrimaryProduct(updatedOnlineProductInfo)
                        v = ToProductVersion(CStr(pi.SKU))

                        If v <> ProductVersionType.DEMO Then
                            saveini("General", "demomode", "false", String.Concat(gblUserPath, "Setup.ini"))

                            LogError("Done updating Setup.ini", "ActivationCheck")
                        End If

                        Try
                            ' Save day count and update time.lic
                            mActivation.CreateTimeLicense(Username, Password, CStr(GetTimeLicensePrimaryProduct(updatedOnlineProductInfo).SKU), GetTimeLicensePrimaryProduct(updatedOnlineProductInfo).ActivationKey, String.Concat(gblUserPath, "time.lic"), False)
                        Catch ex As Exception
                            Errors.Add(New Exception("Could not update time.lic.", ex))
                        End Try
                    Else

                        ' Retrieve offline information
                        LogError("No web connection available; defaulting to local cache.", "ActivationCheck")

                        Try
                            mOfflineStatus = GetOfflineType(GetOfflineState(String.Concat(gblUserPath, "time.lic")))
                        Catch ex As Exception
                            ' Unable to determine offline use
                            mOfflineStatus = OfflineType.UnspecifiedError
                            Errors.Add(New Exception("Could not determine offline use.", ex))
                        End Try

                        If OfflineStatus = OfflineType.OfflineSuccess Or OfflineStatus = OfflineType.OfflineUseExpired Then

                            ret = True

                            SynchronizeClientProducts(onlineProducts)
                            SetDalnoDexVersion(onlineProducts)
                            v = GetPrimaryProductType(onlineProducts)

                            If v <> ProductVersionType.DEMO Then
                                saveini("General", "demomode", "false", String.Concat(gblUserPath, "Setup.ini"))

                                LogError("Done updating Setup.ini", "ActivationCheck")
                            End If
                        Else
                            v = ProductVersionType.DEMO
                        End If

                    End If
                ElseIf Not onlineProducts Is Nothing Then

                    LogError("No product info found in version.xml.enc.", "ActivationCheck")
                    Errors.Add(New Exception("Version.xml.enc is empty."))
                Else
                    LogError("Call to CytaFen.Activation.GetProductInfo returned nothing.", "ActivationCheck")
                    Errors.Add(New Exception("Call to CytaFen.Activation.GetProductInfo returned nothing."))
                End If
            Else

                LogError("File version.xml.enc not found; defaulting to DEMO mode.", "ActivationCheck")
                Errors.Add(New Exception("Version.xml.enc not found."))
            End If

            ' Validate version
            Select Case IsCommandSetRegistered()
                Case ActivationCheckResponseCodes.SUCCESS
                    useDemoCommandSet = False
                Case Else
                    v = ProductVersionType.DEMO
            End Select

            ' If different product then prepare for change and clear the user's registration
            If Not CInt(SingleProductVersion) = CInt(v) Then

                SingleProductVersion = v
                gblProductSku = GetSkuForVersion(SingleProductVersion)

                If SingleProductVersion = ProductVersionType.DEMO Then

                    ClearRegistrationInformation()
                    LogError("Registration removed", "ActivateProduct")
                    cparse = New Parser_Class
                    LogError("Parser class reinitialized.", "ActivateProduct")
                End If

                ret = False
            End If

            Return ret
        End Function

        Public Function ActivateDemo() As Boolean
            Dim demoActivated As Boolean
            Dim accountValidated As Boolean
            Dim errMsg As String
            Dim validate As CytaFen.Activation.NetsimActivationResponseCodes

            Try
                demoActivated = mActivation.IsInternetConnected()
            Catch ex As Exception
                demoActivated = False
                LogError("An error occurred checking web connection", "ActivateDemo")
                Errors.Add(New Exception("An error occurred checking web connection.", ex))
            End Try

            If demoActivated Then
                LogError("Demo activation connected to server successfully", "ActivateDemo")

                Try
                    If String.IsNullOrEmpty(AffiliateId) Then
                        mAffiliateId = loadini("General", "affiliateid", String.Concat(gblUserPath, "setup.ini"))
                    End If
                Catch
                    LogError(String.Concat("Unable to read affiliate id from ", gblUserPath, "setup.ini"), "ActivateDemo")
                End Try

                Try
                    validate = CType(mActivation.SelneroAccount(Username, Password, AffiliateId), CytaFen.Activation.NetsimActivationResponseCodes)
                Catch ex As Exception
                    errMsg = "An error occurred activating the product demo"
                    LogError(errMsg, "ActivateDemo")
                    Errors.Add(New Exception("An error occurred activating the product demo.", ex))
                End Try

                If validate = CytaFen.Activation.NetsimActivationResponseCodes.ValidAccount Then
                    LogError(String.Format("User {0} was found as registered and verified on Selnero.com", Username), "ActivateDemo")
                    accountValidated = True
                    SaveProductFile()
                ElseIf validate = CytaFen.Activation.NetsimActivationResponseCodes.AccountNotVerified Then
                    LogError(String.Format("User {0} was found as registered but not verified on Selnero.com", Username), "ActivateDemo")
                    Errors.Add(New Exception(String.Format("User {0} was found as registered but not verified on Selnero.com.", Username)))
                ElseIf validate = CytaFen.Activation.NetsimActivationResponseCodes.AccountNotFound Then
                    LogError(String.Format("User {0} was not found as registered on Selnero.com", Username), "ActivateDemo")
                    Errors.Add(New Exception(String.Format("User {0} was not found as registered on Selnero.com.", Username)))
                Else
                    LogError("Unknown response while trying to validate account on Selnero.com", "ActivateDemo")
                    Errors.Add(New Exception("Unknown response while trying to validate account on Selnero.com."))
                End If
            Else
                LogError("Demo activation failed to connect to the server", "ActivateDemo")
                Errors.Add(New Exception("Demo activation failed to connect to the server."))
            End If

            Return accountValidated
        End Function

        Private Function ActivateProduct() As Boolean
            Dim onlineProducts As ArrayList
            Dim demoActivated As Boolean
            Dim primaryProduct As CytaFen.ProductInfo
            Dim ret As New ActivationResultArgs

            Dim pathOfProductXmlFile As String = String.Concat(gblUserPath, "version.xml.enc")

            Try
                onlineProducts = mActivation.GetProductInfo(pathOfProductXmlFile)
            Catch ex As Exception
                ret.Errors.Add(New Exception("Could not read updated version.xml.enc.", ex))
                onlineProducts = New ArrayList
            End Try

            For Each pi As CytaFen.ProductInfo In onlineProducts
                ret.SuccessfulActivations.Add(New Product(pi.ActivationKey, CStr(pi.SKU)))
            Next

            For Each p As Product In ret.SuccessfulActivations
                If Not mActivationData.Products.Contains(p, p) Then
                    mActivationData.Products.Add(p)
                End If
            Next

            SaveProductFile()

            SynchronizeClientProducts(onlineProducts)
            SetDalnoDexVersion(onlineProducts)

            primaryProduct = GetPrimaryProduct(onlineProducts)

            ' Retrieve highest product version
            SingleProductVersion = ToProductVersion(CStr(primaryProduct.SKU))
            gblProductSku = GetSkuForVersion(SingleProductVersion)

            saveini("General", "demomode", "false", String.Concat(gblUserPath, "Setup.ini"))

            useDemoCommandSet = False

            Return demoActivated
        End Function

        Public Function ActivateProducts(ByVal pUserProducts As List(Of Product)) As ActivationResultArgs
            Dim pathOfProductXmlFile As String = String.Concat(gblUserPath, "version.xml.enc")        'path to the encrypted version.xml
            Dim ret As New ActivationResultArgs

            Dim primaryProduct As CytaFen.ProductInfo

            Dim pic As New InteropProductComparer

            ' Read products from existing file
            Dim onlineProducts As ArrayList
            Try
                onlineProducts = mActivation.GetProductInfo(pathOfProductXmlFile)
            Catch ex As Exception
                ret.Errors.Add(New Exception("Could not read existing version.xml.enc.", ex))
                onlineProducts = New ArrayList
            End Try

            ' Create array list of ActivationData objects
            Dim activationList As ArrayList = GetUserActivationsArrayList(Username, Password, pUserProducts)

            ' Perform activation
            Dim updateResults As ArrayList
            Try
                updateResults = mActivation.UpdateVersion(activationList)
            Catch ex As Exception
                ret.Errors.Add(New Exception("Error performing online activation of products.", ex))
            End Try

            If Not updateResults Is Nothing Then

                ' Read updated version.xml.enc
                Dim updatedOnlineProductInfo As ArrayList
                Dim activationDatas As New List(Of CytaFen.ActivationData)

                ' Add products from update response
                For Each r As CytaFen.ActivationResponse In updateResults
                    Dim data As New CytaFen.ActivationData
                    data.ActivationKey = r.ActivationKey
                    data.Username = Username
                    data.UserPass = Password
                    If r.ResponseCode = CytaFen.Activation.NetsimActivationResponseCodes.ValidAccount AndAlso Not activationDatas.Contains(data, pic) AndAlso mActivatableSkus.Contains(r.ProductSku) Then
                        activationDatas.Add(data)
                    End If
                Next

                ' Include currently saved file products
                If onlineProducts IsNot Nothing Then
                    For Each pi As CytaFen.ProductInfo In onlineProducts
                        Dim data As New CytaFen.ActivationData
                        data.ActivationKey = pi.ActivationKey
                        data.Username = Username
                        data.UserPass = Password
                        If Not activationDatas.Contains(data, pic) Then
                            activationDatas.Add(data)
                        End If
                    Next
                End If

                Dim updatedOffline As Boolean

                Try
                    ' Retrieve updated version.xml.enc
                    updatedOffline = mActivation.UpdateVersionFileFromOnline(New ArrayList(activationDatas), pathOfProductXmlFile)
                Catch ex As Exception
                    ret.Errors.Add(New Exception("Could not retrieve updated version.xml.enc.", ex))
                End Try

                If updatedOffline Then
                    Try
                        updatedOnlineProductInfo = mActivation.GetProductInfo(pathOfProductXmlFile)
                    Catch ex As Exception
                        ret.Errors.Add(New Exception("Could not read updated version.xml.enc.", ex))
                        updatedOnlineProductInfo = New ArrayList
                    End Try

                    ' Get successful and failed activations
                    For Each p As Product In pUserProducts
                        Dim hasSucceeded As Boolean = False
                        For Each pi As CytaFen.ProductInfo In updatedOnlineProductInfo
                            If Not hasSucceeded AndAlso p.Key = pi.ActivationKey Then
                                ret.SuccessfulActivations.Add(New Product(pi.ActivationKey, CStr(pi.SKU)))
                                hasSucceeded = True
                            End If
                        Next
                        If Not hasSucceeded Then
                            ret.FailedActivations.Add(p.Key)
                        End If
                    Next

                    For Each p As Product In ret.SuccessfulActivations
                        If Not mActivationData.Products.Contains(p, p) Then
                            mActivationData.Products.Add(p)
                        End If
                    Next

                    SaveProductFile()

                    ' Retrieve highest product version
                    SynchronizeClientProducts(updatedOnlineProductInfo)
                    SetDalnoDexVersion(updatedOnlineProductInfo)
                    primaryProduct = GetPrimaryProduct(updatedOnlineProductInfo)
                    Dim pv As String = CStr(ToProductVersion(CStr(primaryProduct.SKU)))
                    Dim pvS As String = GetSkuForVersion(CType(pv, ProductVersionType))
                    saveini("General", "demomode", "false", String.Concat(gblUserPath, "Setup.ini"))
                    LogError("Done updating Setup.ini", "ActivateProducts")

                    Try
                        ' Update timelicense file
                        mActivation.CreateTimeLicense(Username, Password, CStr(GetTimeLicensePrimaryProduct(updatedOnlineProductInfo).SKU), GetTimeLicensePrimaryProduct(updatedOnlineProductInfo).ActivationKey, String.Concat(gblUserPath, "time.lic"), False)
                    Catch ex As Exception
                        ret.Errors.Add(New Exception("Could not update time.lic.", ex))
                    End Try

                    SingleProductVersion = CType(pv, ProductVersionType)
                    gblProductSku = pvS

                    If UpdateCommandSet(Username, Password, "") Then
                        LogError("Command set successfully updated", "ActivateProducts")
                        ret.IsSuccess = True
                    Else
                        LogError("Failed to update command database", "ActivateProduct")
                        ret.Errors.Add(New Exception("Failed to update command database."))
                    End If
                Else
                    LogError("Failed to retrieve new version.xml.enc after product update.", "ActivateProducts")
                    ret.Errors.Add(New Exception("Failed to retrieve new version.xml.enc."))
                End If
            End If

            ' With no version file from the service no key was matched either way: each one failed.
            If ret.SuccessfulActivations.Count = 0 AndAlso ret.FailedActivations.Count = 0 Then ret.FailedActivations.AddRange(pUserProducts.Select(Function(p) p.Key))
            If ret.FailedActivations.Count > 0 Then
                ret.IsSuccess = False
            End If

            Return ret
        End Function

        Public Function DeactivateProducts(ByVal pProductsToDeactivate As List(Of Product)) As Boolean
            Return False
        End Function

        Public Function DeactivateProduct() As Boolean
            Try

                ClearRegistrationInformation()
                LogError("Registration removed", "DeactivateProduct")
                cparse = New Parser_Class
                LogError("Parser class nullified", "DeactivateProduct")

            Catch
                LogError("An error occurred deactivating the product", "DeactivateProduct")

            End Try

            Return False
        End Function

        Public Function IsWebConnected() As Boolean
            Return CheckWebConnection()
        End Function

        Public Function BuildAvailableSkus() As List(Of String)
            Dim ret As New List(Of String)
            For Each p As Product In mAvailableProducts
                ret.Add(p.Sku)
            Next
            Dim valids() As String = New String() {"CIS-NS-100105-01", "CIS-NS-200125-01", "CIS-NS-CCNP-07", "CIS-NS-NETSIMX-11", "CIS-NS-LP-CW-100105-01", "CIS-NS-LP-CW-200105-01", "CIS-NS-LP-CW-100101-01", "CIS-NS-LP-CW-200101-01", "CIS-NS-LP-CW-300101-01", "CIS-NS-LP-CW-300115-01", "CIS-NS-LP-CW-300135-01", "CIS-NS-MH-100101-01", "CIS-NS-MH-200101-01", "CIS-NS-MH-200120-01", "CIS-NS-DEMO"}
            If Not ret.Contains("CIS-NS-DEMO") Then
                For v As Integer = 0 To valids.Length - 1
                    ret.Add(valids(v))
                Next
            End If
            If ret.Contains(GetSkuForVersion(ProductVersionType.CCNP)) Then
                If Not ret.Contains(GetSkuForVersion(ProductVersionType.CCNA)) Then
                    ret.Add(GetSkuForVersion(ProductVersionType.CCNA))
                End If
                If Not ret.Contains(GetSkuForVersion(ProductVersionType.CCENT)) Then
                    ret.Add(GetSkuForVersion(ProductVersionType.CCENT))
                End If
            ElseIf ret.Contains(GetSkuForVersion(ProductVersionType.CCNA)) Then
                If Not ret.Contains(GetSkuForVersion(ProductVersionType.CCENT)) Then
                    ret.Add(GetSkuForVersion(ProductVersionType.CCENT))
                End If
            End If
            Return ret
        End Function

        Public Function GetAvailableSkus() As List(Of String)
            Dim ret As List(Of String) = BuildAvailableSkus()
            Return ret
        End Function

        Public Function SetCredentials(ByVal pEmail As String, ByVal pPassword As String) As Boolean
            If String.IsNullOrEmpty(pEmail) Then
                mActivationData.Username = ""
            Else
                mActivationData.Username = EncryptPassword(pEmail)
            End If

            If String.IsNullOrEmpty(pPassword) Then
                mActivationData.Password = ""
            Else
                mActivationData.Password = EncryptPassword(pPassword)
            End If

            Return True

        End Function

        Public Function SaveProductFile() As Boolean

            Using writer As New StreamWriter(mFilePath)
                Dim xmlSerializer As New System.Xml.Serialization.XmlSerializer(mActivationData.GetType)
                xmlSerializer.Serialize(writer, mActivationData)
                writer.Close()
            End Using

            Return True
        End Function

        Private Function GetAssignedSku(ByRef pPathToFile As String, ByRef pSection As String, ByRef pKey As String) As String
            Return mActivation.GetAssignedSku(pPathToFile, pSection, pKey)
        End Function

        Private Function GetProductSKU(ByRef pFileAndPath As String, ByRef pProductTypeId As String) As String
            Dim strProductSKU As String
            Dim strKey As String

            Try
                strKey = "sku"
                strProductSKU = GetAssignedSku(pFileAndPath, strKey, pProductTypeId)

            Catch ex As Exception
                LogError(ex.ToString, "GetProductSku()")
            End Try

            Return strProductSKU

        End Function

        Private Function IsCommandSetRegistered() As ActivationCheckResponseCodes
            Dim ret As ActivationCheckResponseCodes
            If loadini("General", "demomode", gblUserPath & "Setup.ini") = "false" Then
                If Various_Functions.NewDir(gblUserPath & "mscon43.dll", FileAttribute.Normal) <> String.Empty Then
                    If Various_Functions.NewDir(gblUserPath & "mscon43.lic", FileAttribute.Normal) <> String.Empty Then
                        If ValidateCommandSetLicense(gblUserPath & "mscon43.dll", gblUserPath & "mscon43.lic", "") Then
                            ret = ActivationCheckResponseCodes.SUCCESS
                        Else
                            ret = ActivationCheckResponseCodes.INVALID_COMMAND_SET_LICENSE
                        End If

                    Else
                        ret = ActivationCheckResponseCodes.COMMAND_SET_LICENSE_NOT_FOUND
                    End If
                Else
                    ret = ActivationCheckResponseCodes.COMMAND_SET_NOT_FOUND
                End If
            Else
                ret = ActivationCheckResponseCodes.DEMO_MODE_TRUE
            End If

            LogError("ret = " & CInt(ret), "IsCommandSetRegistered")
            IsCommandSetRegistered = ret
        End Function

        Private Function GetActivationResponseCodeMessage(ByRef ret As ActivationCheckResponseCodes) As String
            Dim errorMessage As String
            Dim offlineExpire As String
            Dim response As String

            Try
                Select Case ret
                    Case ActivationCheckResponseCodes.UNSPECIFIED_ERROR
                        errorMessage = "There was an unspecified error during activation validation."
                    Case ActivationCheckResponseCodes.INVALID_COMMAND_SET_LICENSE
                        errorMessage = "Command Set License is no longer valid."
                    Case ActivationCheckResponseCodes.COMMAND_SET_NOT_FOUND
                        errorMessage = "Command Set was not found."
                    Case ActivationCheckResponseCodes.COMMAND_SET_LICENSE_NOT_FOUND
                        errorMessage = "Command Set License was not found."
                    Case ActivationCheckResponseCodes.OFFLINE_USE_PERIOD_EXPIRED
                        offlineExpire = mActivation.GetDateTimeOfflineExpiration(String.Concat(gblUserPath, "time.lic"), gblProductSku)
                        errorMessage = "The number of days allowed for offline use has expired.  Your product will deactivate on " & offlineExpire & ".  Please establish a connection to the Internet before that date in order to validate your license."
                    Case ActivationCheckResponseCodes.OFFLINE_GRACE_PERIOD_EXPIRED
                        errorMessage = "You have exceeded the number of days allowed for offline use.  Please connect your machine to the Internet to activate the product."
                    Case ActivationCheckResponseCodes.INVALID_USERNAME_PASSWORD
                        errorMessage = "Invalid username or password."
                    Case ActivationCheckResponseCodes.MACHINE_NOT_AUTHORIZED
                        errorMessage = "This machine is not authorized for this product."
                    Case ActivationCheckResponseCodes.SUCCESS
                        errorMessage = "Activation check was successful."
                    Case ActivationCheckResponseCodes.DEMO_MODE_TRUE
                        errorMessage = "The product is currently running in Demo Mode."
                    Case ActivationCheckResponseCodes.INACTIVE_KEY
                        errorMessage = "The activation key is no longer active."
                    Case Else
                        errorMessage = "There was an unknown response during activation validation."
                End Select

                response = errorMessage

            Catch ex As Exception
                Dim strErrorMessage As String
                strErrorMessage = ex.ToString

                LogError(strErrorMessage, "Get_Activation_Response_Code_Message()")

                response = ex.ToString
            End Try

            Return response
        End Function

        Private Function GetOfflineState(ByRef path As String) As ActivationCheckResponseCodes
            Select Case mActivation.ValidateTimedLicense(String.Concat(gblUserPath, "time.lic"))
                Case CytaFen.Activation.TimedLicenseFileCodes.ValidLicense
                    Return ActivationCheckResponseCodes.SUCCESS
                Case CytaFen.Activation.TimedLicenseFileCodes.OfflinePeriodExpired
                    Return ActivationCheckResponseCodes.OFFLINE_USE_PERIOD_EXPIRED
                Case CytaFen.Activation.TimedLicenseFileCodes.GraceExceeded
                    Return ActivationCheckResponseCodes.OFFLINE_GRACE_PERIOD_EXPIRED
                Case Else
                    ' error reading file
                    LogError(String.Concat("Error reading file: ", gblUserPath, "time.lic"), "CheckTimedLicenseFile()")

                    Return ActivationCheckResponseCodes.UNSPECIFIED_ERROR
            End Select
        End Function

        Private Function GetOfflineType(ByVal ret As ActivationCheckResponseCodes) As OfflineType
            Select Case ret
                Case ActivationCheckResponseCodes.OFFLINE_USE_PERIOD_EXPIRED
                    Return OfflineType.OfflineUseExpired
                Case ActivationCheckResponseCodes.OFFLINE_GRACE_PERIOD_EXPIRED
                    Return OfflineType.OfflineGraceExpired
                Case ActivationCheckResponseCodes.SUCCESS
                    Return OfflineType.OfflineSuccess
                Case Else
                    Return OfflineType.UnspecifiedError
            End Select
        End Function

        Private Function CreateActivationFile(ByRef pFileAndPath As String, ByRef pKey As String, ByRef pTypeId As String) As Boolean
            Dim pathToVersionFile As String = String.Concat(gblUserPath, "version.xml.enc")
            Dim assignedSku As String
            Dim ret As Boolean
            If mActivation.CreateActivationFile(pFileAndPath, pKey, pTypeId, pathToVersionFile) Then
                assignedSku = GetProductSKU(String.Concat(gblUserPath, "version.xml.enc"), pTypeId)

                If assignedSku <> "" Then
                    'SKU was found
                    gblProductSku = assignedSku

                    ret = True

                    SingleProductVersion = ParseProductVersion(assignedSku)
                End If
            End If
            Return ret
        End Function

        Private Function UpdateCommandSet(ByVal pUsername As String, ByVal pPassword As String, ByVal pSku As String, Optional ByRef pShowMessage As Boolean = False) As Boolean
            Dim objHash As New CytaFen.HashUtility
            LogError("sku = " & pSku, "commandSetUpdate")
            LogError("userName = " & pUsername, "commandSetUpdate")

            Dim isConnected As Boolean
            Dim message As String
            Dim style As MsgBoxStyle

            isConnected = IsWebConnected()
            If Not isConnected Then
                message = "There was a problem connecting to the server.  Would you like to configure proxy settings?"
                style = MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question
                If Various_Functions.NewDir(String.Concat(gblUserPath, "mscon43.dll"), FileAttribute.Normal) <> "" Then
                    If Not ValidateCommandSetLicense(String.Concat(gblUserPath, "mscon43.dll"), String.Concat(gblUserPath, "mscon43.lic"), pSku) Then
                        Various_Functions.LogMsgBox("Error validating command set.  The application will now return to demo mode", MsgBoxStyle.Critical, "", "", "")
                        ClearRegistrationInformation()
                    End If
                End If
            End If

            Dim accessCode As Short
            Dim updated As Boolean

            If isConnected Then
                accessCode = CShort(mActivation.CheckCommandSetAuthorization(pUsername, pPassword, GetPrimaryProductSku(), False))
                If accessCode = 4 Then
                    ClearRegistrationInformation()
                ElseIf accessCode = 2 Or accessCode = 3 Then
                    message = "We could not authenticate you or you are not authorized to retrieve this content.  Please check your login information and try again."
                    style = MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question
                ElseIf accessCode = 1 Then
                    If mActivation.CommandSetNeedsUpdate(String.Concat(gblUserPath, "mscon43.dll"), String.Concat(gblUserPath, "mscon43.lic"), "", CytaFen.HashUtility.HashAlgorithmEnum.MD5) Then
                        LogError("actobject.commandSetNeedsUpdate = true", "commandSetUpdate")
                        If Not mActivation.DownloadCommandSet(pUsername, pPassword, GetPrimaryProductSku(), String.Concat(gblUserPath, "mscon43.dll"), False) Then
                            message = "There was an unexpected error while retrieving the command set."
                            style = MsgBoxStyle.OkCancel
                        Else
                            updated = True
                            message = "Command set has been updated."
                            style = MsgBoxStyle.OkCancel Or MsgBoxStyle.Information
                        End If
                    Else
                        message = "Your command set is already up to date."
                        style = MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question
                        updated = True
                    End If
                    If updated AndAlso Not mActivation.DownloadCommandSetLicense(pUsername, pPassword, GetPrimaryProductSku(), String.Concat(gblUserPath, "mscon43.dll"), String.Concat(gblUserPath, "mscon43.lic"), False) Then
                        message = "There was an unexpected error while retrieving your command set license."
                        updated = False
                    End If
                Else
                    message = "There was an unexpected response while trying to authenticate you. Please check your login information and try again."
                    style = MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question
                End If
            End If

            If Various_Functions.NewDir(String.Concat(gblUserPath, "mscon43.dll"), FileAttribute.Normal) <> "" Then
                useDemoCommandSet = False
            Else
                useDemoCommandSet = True
            End If

            If pShowMessage Then
                Various_Functions.LogMsgBox(message, style, "", "", "")
            End If

            Return updated
        End Function

        Private Function ValidateCommandSetLicense(ByRef pPathToCommandSet As String, ByRef pPathToLicenseFile As String, ByRef pSku As String) As Boolean

            Dim sResult As String
            Dim IsCommandSetValid As Boolean

            LogError("pathToCommandSet = " & pPathToCommandSet & ", pathtolicensefile = " & pPathToLicenseFile & ", sku = " & pSku, "ValidateCommandSetDateTimeCreated()")

            sResult = mActivation.GetCommandSetCreationDate(pPathToCommandSet)

            If sResult = mActivation.GetLicenseValue(pPathToLicenseFile, "datetimecreated", pSku) Then
                ' Command set license is valid and matches the command set itself
                IsCommandSetValid = True
            End If

            Return IsCommandSetValid

        End Function

        Private Function CheckWebConnection() As Boolean
            Try
                Dim objActivationConnection As CytaFen.Activation
                If (Not mActivation Is Nothing) Then
                    objActivationConnection = mActivation
                Else
                    objActivationConnection = New CytaFen.Activation
                End If

                If Not objActivationConnection Is Nothing Then
                    If Not objActivationConnection.IsInternetConnected() Then
                        If objActivationConnection.IsProxySettingsFileAvailable(String.Concat(gblUserPath, "proxy.xml")) Then
                            objActivationConnection.TrySetupProxyMode(String.Concat(gblUserPath, "proxy.xml"))
                            Return True
                        End If
                    Else
                        Return True
                    End If
                End If

            Catch ex As Exception
                Dim strErr As String
                strErr = ex.ToString
                LogError(strErr, "CheckwebConnection")
            End Try

            Return False

        End Function

        Private Function CheckLicenseFileExpireDate(ByRef pPathToLicenseFile As String, ByRef pSku As String) As Boolean
            Dim sLicenseDate As String
            Dim goodDate As Boolean

            Try
                goodDate = False
                sLicenseDate = mActivation.GetLicenseValue(pPathToLicenseFile, "expirationdate", pSku)

                LogError("expiration date set", "CheckLicenseFileExpireDate")
                LogError("expiration date = " & sLicenseDate, "CheckLicenseFileExpireDate")

                If sLicenseDate <> "" Then
                    LogError("expiration date not empty", "CheckLicenseFileExpireDate")

                    If sLicenseDate <> "NULL" Then
                        LogError("expiration date not null", "CheckLicenseFileExpireDate")

                        If mActivation.IsLicenseDateValid(sLicenseDate) Then
                            goodDate = True
                        End If
                    End If
                End If

                LogError("setting return value of function", "CheckLicenseFileExpireDate")
                LogError("CheckLicenseFileExpireDate = " & goodDate, "CheckLicenseFileExpireDate")

            Catch ex As Exception
                Dim strErr As String
                strErr = ex.ToString
                LogError(strErr, "CheckLicenseFileExpireDate")
            End Try

            Return goodDate
        End Function

        Public Shared Function ParseProductVersion(ByRef sku As String) As ProductVersionType
            Dim ver As ProductVersionType
            If InStr(1, sku, "ccna", CompareMethod.Text) <> 0 Or InStr(1, sku, "200120", CompareMethod.Text) <> 0 Then
                ver = ProductVersionType.CCNA
            ElseIf InStr(1, sku, "ccnp", CompareMethod.Text) <> 0 Then
                ver = ProductVersionType.CCNP
            ElseIf InStr(1, sku, "ccent", CompareMethod.Text) <> 0 Or InStr(1, sku, "100101", CompareMethod.Text) <> 0 Then
                ver = ProductVersionType.CCENT
            End If
            Return ver
        End Function

        Private Sub LoadLsClient()

            Dim sku As String
            Dim prods As New List(Of Product)

            Select Case mLicenseState
                Case LicenseState.Available
                    If mLicenseClient.ProductIDInfo = "40050" Then
                        sku = "CIS-NS-CCNP-07"
                        mProductVersion = ProductVersionType.CCNP
                    Else
                        'Generic sku due to generic product id
                        sku = "CIS-NS-200125-01"
                        mProductVersion = ProductVersionType.CCNA
                    End If

                    prods.Add(New Product("", sku))
                    If Not String.IsNullOrEmpty(mLicenseClient.AuthorizedSkus) Then
                        Dim skus() As String = Split(mLicenseClient.AuthorizedSkus, ",")
                        For i As Integer = 0 To skus.Length - 1
                            prods.Add(New Product("", skus(i).ToUpper))
                        Next
                    End If
                    mAvailableProducts = New ReadOnlyCollection(Of Product)(prods)
                    SingleProductVersion = ToProductVersion(sku)
                    gblProductSku = GetSkuForVersion(SingleProductVersion)
                    useDemoCommandSet = False
                Case LicenseState.Denied
                    mProductVersion = ProductVersionType.DEMO
                Case LicenseState.Unavailable
                    mProductVersion = ProductVersionType.DEMO
                Case Else
                    mProductVersion = ProductVersionType.DEMO
            End Select

        End Sub

        Private Function StartLsClient() As Integer
            If Not mLsBackgroundWorker Is Nothing Then
                Me.mCancelPending = True
                Me.mLsBackgroundWorker.CancelAsync()
            Else
                Me.mLsBackgroundWorker = New BackgroundWorker
            End If

            mLsBackgroundWorker.WorkerSupportsCancellation = True
            mLsBackgroundWorker.WorkerReportsProgress = True
            mLsBackgroundWorker.RunWorkerAsync()

            Do
                System.Windows.Forms.Application.DoEvents()
                If mLicenseClient IsNot Nothing Then
                    mLicenseState = CType(mLicenseClient.LicenseAvailable, LicenseState)
                End If
                Threading.Thread.Sleep(1)
            Loop Until mLicenseState = LicenseState.Available Or mLicenseState = LicenseState.Unavailable Or mLicenseState = LicenseState.Denied
            LoadLsClient()
        End Function

        Private Function ContainsSku(ByVal pFoundProduct As ArrayList, ByVal pSKU As String) As Boolean
            Try
                For Each info As CytaFen.ProductInfo In pFoundProduct
                    If info.SKU = pSKU Then
                        Return True
                    End If
                Next
            Catch
                Return False
            End Try
            Return False
        End Function

        Private Sub SetDalnoDexVersion(ByVal pProducts As ArrayList)
            If Not ContainsSku(pProducts, GetSkuForVersion(ProductVersionType.CCNP)) AndAlso Not ContainsSku(pProducts, GetSkuForVersion(ProductVersionType.CCNA)) AndAlso Not ContainsSku(pProducts, GetSkuForVersion(ProductVersionType.CCENT)) Then
                If ContainsSku(pProducts, Icnd1Course200120.Course200120Code) Then
                    DalnoDexRestrictedVersion = ProductCatalog.Priority.High
                ElseIf ContainsSku(pProducts, Icnd1Course200101.Course200101Code) Then
                    DalnoDexRestrictedVersion = ProductCatalog.Priority.High
                ElseIf ContainsSku(pProducts, Icnd1Course100101.Course100101Code) Then
                    DalnoDexRestrictedVersion = ProductCatalog.Priority.Medium
                Else
                    DalnoDexRestrictedVersion = ProductCatalog.Priority.Low
                End If
            Else
                DalnoDexRestrictedVersion = ProductCatalog.Priority.Low
            End If

        End Sub

        Private Sub SynchronizeClientProducts(ByVal pOnlineProductsInfo As ArrayList)
            Dim matchedProducts As New List(Of Product)
            Dim unmatchedProducts As New List(Of Product)
            Dim matchFound As Boolean

            For Each userProduct As Product In Me.mActivationData.Products
                matchFound = False
                For Each pi As CytaFen.ProductInfo In pOnlineProductsInfo
                    If Not matchFound AndAlso userProduct.Key = pi.ActivationKey Then
                        matchedProducts.Add(userProduct)
                        matchFound = True
                    End If
                Next
                If Not matchFound Then
                    unmatchedProducts.Add(userProduct)
                End If
            Next

            mAvailableProducts = New ReadOnlyCollection(Of Product)(matchedProducts)
            mUnmatchedProducts = New List(Of Product)(unmatchedProducts)
        End Sub

        Private Function EncryptPassword(sString As String) As String
            If String.IsNullOrEmpty(sString) Then
                Return ""
            Else
                Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(sString))
            End If

        End Function

        Private Function DecryptPassword(sString As String) As String
            If String.IsNullOrEmpty(sString) Then
                Return ""
            Else
                Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(sString))
            End If

        End Function

        Private Function GetUserActivationsArrayList(ByVal username As String, ByVal userpass As String, ByVal userProducts As List(Of Product)) As ArrayList
            Dim activationList As New ArrayList

            For Each p As Product In userProducts
                Dim pa As New CytaFen.ActivationData
                pa.Username = username
                pa.UserPass = userpass
                pa.ActivationKey = p.Key
                pa.ProductSku = ""
                pa.ProductIdentifier = CytaFen.ActivationData.ProductIdentifierEnum.ActivationKey

                activationList.Add(pa)
            Next
            Return activationList
        End Function

        Private Function GetMatchingProductInfo(ByVal pi As CytaFen.ProductInfo, ByVal pProductInfoList As ArrayList) As CytaFen.ProductInfo
            For Each p As CytaFen.ProductInfo In pProductInfoList
                If p.ActivationKey = pi.ActivationKey Then
                    Return p
                End If
            Next
            Return Nothing
        End Function

        Public Shared Function ToProductVersion(ByVal sku As String) As ProductVersionType
            Select Case sku
                Case "CIS-NS-CCNP-07"
                    Return ProductVersionType.CCNP
                Case "CIS-NS-200125-01"
                    Return ProductVersionType.CCNA
                Case "CIS-NS-100105-01"
                    Return ProductVersionType.CCENT
                Case Else
                    Return ProductVersionType.DEMO
            End Select
        End Function

        Public Shared Function GetSkuForVersion(ByVal pvt As ProductVersionType) As String
            Select Case pvt
                Case ProductVersionType.CCENT
                    Return "CIS-NS-100105-01"
                Case ProductVersionType.CCNA
                    Return "CIS-NS-200125-01"
                Case ProductVersionType.CCNP
                    Return "CIS-NS-CCNP-07"
                Case Else
                    Return "CIS-NS-DEMO-05"
            End Select
        End Function

        Private Function GetTimeLicensePrimaryProduct(ByVal pProducts As ArrayList) As CytaFen.ProductInfo

            If pProducts.Count > 0 Then
                Return CType(pProducts(0), CytaFen.ProductInfo)
            End If
            Return New CytaFen.ProductInfo(CytaFen.ProductInfo.ProductTypeEnum.LicensedAccessPrivledge, "", "", "", "", False, "")
        End Function

        Private Function GetPrimaryProductSku() As String

            If mAvailableProducts.Count > 0 Then
                Return mAvailableProducts(0).Sku
            End If

            Return GetSkuForVersion(ProductVersionType.DEMO)
        End Function

        Private Function GetPrimaryProduct(ByVal pProducts As ArrayList) As CytaFen.ProductInfo 'Ranking is CCNP, CCNA
            Dim primary As New CytaFen.ProductInfo(CytaFen.ProductInfo.ProductTypeEnum.LicensedAccessPrivledge, "", "", "", "", False, "")
            For Each pinfo As CytaFen.ProductInfo In pProducts
                If pinfo.ProductType = CytaFen.ProductInfo.ProductTypeEnum.LicensedAccessPrivledge Then
                    If pinfo.SKU = GetSkuForVersion(ProductVersionType.CCNP) Then
                        '   Nothing can be better so bail.
                        Return pinfo
                    ElseIf pinfo.SKU = GetSkuForVersion(ProductVersionType.CCNA) Then
                        primary = pinfo
                    ElseIf pinfo.SKU = GetSkuForVersion(ProductVersionType.CCENT) And primary.SKU <> GetSkuForVersion(ProductVersionType.CCNA) Then
                        primary = pinfo
                    End If
                End If
            Next
            If primary.SKU <> GetSkuForVersion(ProductVersionType.CCNA) Then
                For Each pinfo As CytaFen.ProductInfo In pProducts
                    If pinfo.SKU = Icnd1Course200120.Course200120Code OrElse pinfo.SKU = Icnd1Course100101.Course100101Code _
                        OrElse pinfo.SKU = Icnd1Course200101.Course200101Code Then
                        primary = New CytaFen.ProductInfo(CytaFen.ProductInfo.ProductTypeEnum.LicensedAccessPrivledge, GetSkuForVersion(ProductVersionType.CCNA), "", "", "", True, "")
                    End If
                Next
            End If
            Return primary
        End Function

        Private Function GetPrimaryProductType(ByVal pProducts As ArrayList) As ProductVersionType
            Return ToProductVersion(CStr(GetPrimaryProduct(pProducts).SKU))
        End Function

        Private Function VerifiedVersionFileFromOnline(pOnlineProducts As ArrayList, pUpdatedProducts As ArrayList) As Boolean
            Dim matchFound As Boolean = True
            Dim matchedItem As CytaFen.ProductInfo

            For Each pi As CytaFen.ProductInfo In pOnlineProducts
                matchedItem = GetMatchingProductInfo(pi, pUpdatedProducts)

                If matchedItem Is Nothing Then
                    ' No matching file product for one of the online products
                    matchFound = False
                Else
                    pUpdatedProducts.Remove(matchedItem)
                End If
            Next

            If pUpdatedProducts.Count > 0 Then
                ' There are updated products that are not a part of online list
                matchFound = False
            End If

            Return matchFound

        End Function

        Private Sub mLsBackgroundWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles mLsBackgroundWorker.DoWork

            If mLicenseClient Is Nothing Then
                mLicenseClient = New bosonlc.clsLicenseClient
            End If

            With mLicenseClient
                .LicenseClientTitle = "Selnero License Server Client"
                .ClientInfo = "NTSM"
                .AppNameInfo = "Selnero Netsim"
                .ProductIDInfo = "40050"
            End With

            Try
                'Display the license server client
                mLicenseClient.ShowClient()
            Catch ex As Exception
                LogError("Unable to display ls client: " & ex.ToString, "Load_License_Server_Client()")
            End Try

            'Main check and loop
            Do
                Threading.Thread.Sleep(1)
            Loop While mLicenseClient.LicenseAvailable <> 5 AndAlso mLicenseClient.LicenseAvailable <> 75 AndAlso mLicenseClient.LicenseAvailable <> 86

            mLsBackgroundWorker.ReportProgress(CInt(mLicenseClient.LicenseAvailable))

            Do
                System.Threading.Thread.Sleep(5000)
                If mLicenseClient IsNot Nothing Then
                    mLsBackgroundWorker.ReportProgress(CInt(mLicenseClient.LicenseAvailable))
                End If
            Loop While mLicenseClient IsNot Nothing

        End Sub

        Private Sub mLsBackgroundWorker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles mLsBackgroundWorker.ProgressChanged
            If Not mLicenseClient Is Nothing AndAlso CInt(mLicenseState) <> e.ProgressPercentage Then
                mLicenseState = CType(e.ProgressPercentage, LicenseState)
                LoadLsClient()
            End If
        End Sub

        Private Sub mLsBackgroundWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles mLsBackgroundWorker.RunWorkerCompleted
            If e.Cancelled Then
                If Me.mCancelPending Then
                    Me.mCancelPending = False
                End If
            End If
        End Sub
    End Class
End Namespace
