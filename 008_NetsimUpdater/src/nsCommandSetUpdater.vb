' Decides whether the local command set must be fetched again, and downloads it together with its
' license through an Activation object that handles authorization, validation, download and
' license calls. Credentials come either from the ACTIVATION rows of a SQL CE AppSettings table or
' from an XML file with Base64-encoded fields. The XML path also picks the product SKU and stores
' it in _productSKU, which the authorization check and the private DownloadCommandSet overload
' read later. So a caller that ends in a download loads credentials and SKU first, then calls
' IsNewCommandSetAvailable, then DownloadCommandSet. The Proxy setter pushes one proxy into both
' web clients.
Imports CytaFen
Imports System.Windows.Forms
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Xml.Serialization

Imports log4net


Public Class nsCommandSetUpdater

    Private Shared ReadOnly log As ILog = LogManager.GetLogger(GetType(nsCommandSetUpdater))

#Region "Members"
    Private _nsws As New CytaFen.NetsimAccess.NetsimAccess
    Private _proxy As nsProxy
    Private _activationCredentials As New nsActivationCredentials
    Private _pathToCommandSet As String
    Private _productSKU As String
    Private _pathToVersionXMLFile As String
    Private _newCommandSet As Boolean
    ''' <summary>
    ''' Handles every authorization, validation, download, license and SKU-reading call made by this
    ''' class; its proxy settings are replaced only through the Proxy setter.
    ''' </summary>
    Private _act As New Activation
    ''' <summary>
    ''' Starts at 0, which matches no named code, and changes only when the call in
    ''' IsNewCommandSetAvailable returns without throwing. CType accepts any integer, so codes
    ''' outside 1 to 6 can also end up here.
    ''' </summary>
    Private _isAuthorizedForContent As IsAuthorizedReturnCodesEnum


#End Region

#Region "Public Methods"

    Public ReadOnly Property IsAuthorizedForContent() As IsAuthorizedReturnCodesEnum
        Get
            Return _isAuthorizedForContent
        End Get
    End Property

    ''' <summary>
    ''' GetProductSkuForProductType maps these members to SKU strings; isProductSkuApplicationType
    ''' checks every member except DEMO.
    ''' </summary>
    Public Enum ProductVersionType
        DEMO = 0
        CCENT = 1
        CCNA = 2
        CCNP = 3
    End Enum


    Public Enum IsAuthorizedReturnCodesEnum
        SUCCESS = 1
        Invalid_User_Name_Password = 2
        User_Not_Found = 3
        Inactive_Activation_Key = 4
        Activation_Key_Not_Found = 5
        UNSPECIFIED_ERROR = 6

    End Enum


    ''' <summary>
    ''' Used to set and get the value of whether or a new command set is available
    ''' </summary>
    Public Property NewCommandSetAvailable() As Boolean
        Get
            Return _newCommandSet
        End Get
        Set(ByVal value As Boolean)
            _newCommandSet = value
        End Set
    End Property

    ''' <summary>
    ''' Used to to get and set the path on the local machine to where the products.xml file is
    ''' </summary>
    Public Property PathToVersionXMLFile() As String
        Get
            Return _pathToVersionXMLFile
        End Get
        Set(ByVal value As String)
            _pathToVersionXMLFile = value
        End Set
    End Property

    ''' <summary>
    ''' Used to get and set the activation credentials
    ''' </summary>
    Public Property ActivationCredentials() As nsActivationCredentials
        Get
            Return _activationCredentials
        End Get
        Set(ByVal value As nsActivationCredentials)
            _activationCredentials = value
        End Set
    End Property

    ''' <summary>
    ''' Used to get and set the path on the local machine to the latest command set.
    ''' This should be set after the command set update is complete so when it is accessed, the command set.
    ''' </summary>
    Public Property PathToCommandSet() As String
        Get
            Return _pathToCommandSet
        End Get
        Set(ByVal value As String)
            _pathToCommandSet = value
        End Set
    End Property

    ''' <summary>
    ''' The Activation object receives the nsProxy's strings as they are at this moment, so later
    ''' edits to that nsProxy reach it only if this property is set again. Setting Nothing clears
    ''' the proxy on both clients.
    ''' </summary>
    Public Property Proxy() As nsProxy
        Get
            Return _proxy
        End Get
        Set(ByVal value As nsProxy)
            _proxy = value
            If Not _proxy Is Nothing Then
                _nsws.Proxy = _proxy.Proxy
                _act.SetProxy(_proxy.ProxyHost, _proxy.ProxyUsername, _proxy.ProxyPassword, _proxy.ProxyDomain, "")
            Else
                _nsws.Proxy = Nothing
                _act.SetProxy("", "", "", "", "")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until GetCredentialsFromFile finds an application SKU or GetProductSku runs.
    ''' </summary>
    Public ReadOnly Property ProductSku() As String
        Get
            Return _productSKU
        End Get
    End Property

    ''' <summary>
    ''' Determines whether or not a newer command set is available on the server
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Function IsNewCommandSetAvailable(ByVal pathToCommandSet As String, ByVal productSku As String) As Boolean
        Dim pathToCommandSetLicense As String

        ' In Visual Basic, comparing with "" is also True for Nothing, so a null path gets the
        ' default DLL in the application folder as well.
        If pathToCommandSet = "" Then
            pathToCommandSet = AppDomain.CurrentDomain.BaseDirectory & "mscon43.dll"
        End If

        ' The license is expected beside the DLL. For example, C:\App\cs\mscon43.dll gives
        ' C:\App\cs\mscon43.lic.
        pathToCommandSetLicense = IO.Path.GetDirectoryName(pathToCommandSet) & IO.Path.DirectorySeparatorChar & "mscon43.lic"

        log.Info("pathtocommandsetlic = " & pathToCommandSetLicense)

        Try
            'check if the machine is authorized to download the command set
            log.Info("username = " & _activationCredentials.Username & ", sku = " & _productSKU)
            ' This check uses the stored credentials and the _productSKU field, not the productSku
            ' argument. Its result is only recorded in _isAuthorizedForContent and never changes
            ' the return value. It runs before the file checks, so it happens on every call.
            _isAuthorizedForContent = CType(_act.IsAuthorizedForContentUpdate(_activationCredentials.Username, _activationCredentials.Password, _productSKU, False), IsAuthorizedReturnCodesEnum)

        Catch ex As Exception
            log.Info("Error checking if machine is authorized for command set: " & ex.ToString())
        End Try


        ' True means "download needed". A missing DLL, a missing license, a failed validation and
        ' an exception during validation all lead to True.
        If System.IO.File.Exists(pathToCommandSet) = False Then
            'if this file doesn't exist, then download it
            log.Info("File not found: " & pathToCommandSet)
            Return True
        End If

        If System.IO.File.Exists(pathToCommandSetLicense) = False Then
            'if this file doesn't exist, then download it
            log.Info("File not found: " & pathToCommandSetLicense)
            Return True
        End If

        Try
            ' validateCommandSet checks the DLL against its license for the given SKU with SHA1. A
            ' valid pair gives False here.
            Return Not _act.validateCommandSet(pathToCommandSet, pathToCommandSetLicense, productSku, HashAlgoEnum.SHA1)


        Catch ex As Exception
            log.Info(ex.Message)
            Return True
        End Try

    End Function
    ''' <summary>
    ''' Downloads the command set
    ''' </summary>
    Private Function DownloadCommandSet() As Boolean
        ' Reads _pathToCommandSet and _productSKU, so both must be set first. The path is not
        ' defaulted here as it is in IsNewCommandSetAvailable.
        Return DownloadCommandSet(_activationCredentials.Username, _activationCredentials.Password, _productSKU, _pathToCommandSet)
    End Function

    Public Function DownloadCommandSet(ByVal username As String, ByVal password As String, ByVal sku As String, ByVal pathToCommandSet As String) As Boolean

        Dim isDownloaded As Boolean
        Dim pathToCommandSetLicense As String

        isDownloaded = False
        pathToCommandSetLicense = IO.Path.GetDirectoryName(pathToCommandSet) & IO.Path.DirectorySeparatorChar & "mscon43.lic"


        Try

            'download the command set
            isDownloaded = _act.DownloadCommandSet(username, password, sku, pathToCommandSet, False)
            ' The license is requested only after a successful download. Its outcome is logged but
            ' never changes the return value.
            If isDownloaded Then
                'get the command set license
                If Not _act.RetrieveCommandSetActivation(username, password, sku, pathToCommandSet, pathToCommandSetLicense, False) Then
                    log.Info("There was an unexpected error while retrieving your command set license.")
                Else
                    log.Info("retrieve command set license returned true")
                End If
            End If


        Catch ex As Exception
            ' If the license call throws, isDownloaded is already True and stays True, so True is
            ' returned even though the license step ended in an exception.
            log.Info("Error retrieving Command Set: username = " & username & ", sku = " & sku & ", path to command set = " & pathToCommandSet)
        End Try

        Return isDownloaded
    End Function

    ''' <summary>
    ''' Only arrays of equal length and content give True. A shorter hash1 or a Nothing array gives
    ''' False at once. A longer hash1 reads past the end of hash2, and the Catch turns that
    ''' exception into False; for example, {1,2,3} against {1,2} is False.
    ''' </summary>
    Private Function compareHashes(ByVal hash1() As Byte, ByVal hash2() As Byte) As Boolean
        Dim i As Integer
        Try
            If hash1 Is Nothing OrElse hash2 Is Nothing Then Return False
            If hash1.Length < hash2.Length Then Return False

            For i = 0 To hash1.Length - 1
                If hash1(i) <> hash2(i) Then
                    Return False
                End If
            Next
            Return True

        Catch ex As Exception
            log.Info(ex.Message)
            Return False
        End Try
    End Function

#End Region


#Region "nsCommandSetUpdater Methods"
    Sub New()
    End Sub

    ''' <summary>
    ''' Reads the value stored under "sku" in the given file using the activation key. On failure,
    ''' an empty string is both returned and stored in _productSKU, replacing any SKU already held.
    ''' </summary>
    Private Function GetProductSku(ByVal pathToVersionXMLFile As String, ByVal activationKey As String) As String

        Dim productSKU As String = ""
        Try

            productSKU = _act.GetFromDatStringDecrypted(pathToVersionXMLFile, "sku", activationKey)

        Catch ex As Exception
            log.Info("Could not retrieve sku from file " & pathToVersionXMLFile & ": " & ex.ToString)
        End Try

        _productSKU = productSKU
        Return productSKU
    End Function

    ''' <summary>
    ''' This is the shape of the XML file read by GetCredentialsFromFile. Username and Password hold
    ''' Base64 text. Products is created in the constructor, so a file without product entries still
    ''' yields an empty list to loop over.
    ''' </summary>
    Public Class ActivationData
        Public Sub New()
            Products = New List(Of Product)
        End Sub
        Public Property Username As String

        Public Property Password As String

        Public Property Products As List(Of Product)

    End Class

    ''' <summary>
    ''' Two products compare equal when their Keys match ordinally ignoring case, e.g. "ab12" and
    ''' "AB12"; Sku plays no part. GetHashCode follows the same rule, so equal keys hash alike, as
    ''' HashSet or Distinct require. A Nothing Key makes GetHashCode throw ArgumentNullException.
    ''' </summary>
    Public Class Product
        Implements IEqualityComparer(Of Product)

        Public Sub New()

        End Sub

        Public Sub New(ByVal pKey As String)
            Key = pKey
        End Sub

        Public Sub New(ByVal pKey As String, ByVal pSku As String)
            Key = pKey
            Sku = pSku
        End Sub

        Public Property Key As String
        Public Property Sku As String

        Public Overloads Function Equals(ByVal x As Product, ByVal y As Product) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of Product).Equals
            Return String.Compare(x.Key, y.Key, StringComparison.OrdinalIgnoreCase) = 0
        End Function

        Public Overloads Function GetHashCode(ByVal obj As Product) As Integer Implements System.Collections.Generic.IEqualityComparer(Of Product).GetHashCode
            Return StringComparer.OrdinalIgnoreCase.GetHashCode(obj.Key)
        End Function
    End Class

    ''' <summary>
    ''' Keeps three known keys from the ACTIVATION rows and ignores other keys. A later duplicate
    ''' row overwrites an earlier one, and a missing key leaves that credential at its default. Open
    ''' is outside any Try, so a bad connection string or missing database throws to the caller.
    ''' </summary>
    Public Function GetCredentialsFromDB(ByVal DBConnectionString As String) As nsActivationCredentials
        Dim _credentials As New nsActivationCredentials
        Dim sqlCeConn As New SqlCeConnection
        Dim sqlCeCmd As New SqlCeCommand
        sqlCeConn.ConnectionString = DBConnectionString
        sqlCeConn.Open()

        sqlCeCmd.Connection = sqlCeConn
        sqlCeCmd.CommandType = CommandType.Text

        sqlCeCmd.CommandText = "select [Key], Value from AppSettings where Category='ACTIVATION'"

        Dim key As String
        Dim val As String
        Dim results As SqlCeDataReader = Nothing

        Try
            results = sqlCeCmd.ExecuteReader()
            While results.Read()
                ' A row whose Key or Value cannot be read as a string, such as a NULL, is logged
                ' and skipped, and reading continues with the next row.
                Try
                    key = results.GetString(0)
                    val = results.GetString(1)
                    Select Case key
                        Case "CustomerEmail"
                            _credentials.Username = val
                        Case "CustomerPass"
                            _credentials.Password = val
                        Case "CustomerKey"
                            _credentials.ActivationKey = val
                    End Select
                Catch ex As Exception
                    log.Info("Could not get values from data reader. " + ex.Message)
                    log.Debug(ex.ToString())
                End Try
            End While
        Catch ex As Exception
            log.Info("Could not execute reader. " + ex.ToString())
        End Try

        ' results stays Nothing when ExecuteReader threw, hence the check before closing.
        If results IsNot Nothing Then
            results.Close()
        End If
        sqlCeCmd.Dispose()
        sqlCeConn.Close()
        sqlCeConn.Dispose()
        Return _credentials
    End Function


    ''' <summary>
    ''' When the file is missing or unreadable, _AD remains an empty ActivationData. Its Nothing
    ''' username and password then decode to empty strings.
    ''' </summary>
    Public Function GetCredentialsFromFile(ByVal pathToXmlFile As String) As nsActivationCredentials
        Dim _credentials As New nsActivationCredentials
        Dim _AD As New ActivationData
        log.Info("pathToXmlFile = " + pathToXmlFile)
        If File.Exists(pathToXmlFile) Then
            Try
                Using reader As New StreamReader(pathToXmlFile)
                    Dim xml As New XmlSerializer(_AD.GetType)
                    _AD = xml.Deserialize(reader)
                    reader.Close()
                End Using
            Catch ex As Exception
                log.Info("Unable to retrieve values from xml: " + ex.Message)
                log.Debug(ex.ToString())

                If _AD Is Nothing Then
                    _AD = New ActivationData
                End If
            End Try
        Else
            log.Info("File or path does not exist: " + pathToXmlFile)
        End If
        If Not _AD Is Nothing Then
            ' Base64Decode runs outside the Try, so a stored value that is not valid Base64 throws
            ' FormatException to the caller.
            _credentials.Username = Base64Decode(_AD.Username)
            _credentials.Password = Base64Decode(_AD.Password)
            log.Info("Username = " + _credentials.Username)
            log.Info("Password = " + If(String.IsNullOrEmpty(_credentials.Password), "", "********"))
            ' Each application-type product overwrites the key and the SKU, so when several match,
            ' the last one in the file wins. If none match, ActivationKey stays unset and
            ' _productSKU keeps its earlier value.
            For Each prod In _AD.Products
                log.Info("checking if product sku " & prod.Sku & " is an application type.")
                If isProductSkuApplicationType(prod.Sku) Then
                    _credentials.ActivationKey = prod.Key
                    _productSKU = prod.Sku
                    log.Info("Yes this is an application sku.  ActKey = " & _credentials.ActivationKey)
                    log.Info("me._productsku = " & prod.Sku)
                End If
            Next
        End If
        Return _credentials


    End Function

    Private Function isProductSkuApplicationType(ByVal pSku As String) As Boolean
        ' True for the CCENT, CCNA and CCNP SKUs and for three further literal SKUs; the demo SKU
        ' and anything else give False. Because Or does not short-circuit, all three lookups run
        ' even when the first one matches.
        If GetProductSkuForProductType(ProductVersionType.CCENT) = pSku _
            Or GetProductSkuForProductType(ProductVersionType.CCNA) = pSku _
            Or GetProductSkuForProductType(ProductVersionType.CCNP) = pSku Then
            Return True
        End If
        If pSku = "CIS-NS-MH-100101-01" OrElse _
           pSku = "CIS-NS-MH-200101-01" OrElse _
           pSku = "CIS-NS-MH-200120-01" Then
            Return True
        End If
        Return False
    End Function


    Private Function GetProductSkuForProductType(ByVal pType As ProductVersionType) As String
        ' DEMO, and any value outside the named members, falls to Case Else and gets the demo SKU.
        Select Case pType
            Case ProductVersionType.CCNP
                Return "CIS-NS-CCNP-07"
            Case ProductVersionType.CCNA
                Return "CIS-NS-200125-01"
            Case ProductVersionType.CCENT
                Return "CIS-NS-100105-01"
            Case Else
                Return "CIS-NS-DEMO-05"
        End Select
    End Function

    ''' <summary>
    ''' Empty or Nothing input returns an empty string instead of throwing. Other input must be
    ''' valid Base64, and its bytes are read as UTF-8; for example, "YWJj" gives "abc".
    ''' </summary>
    Private Function Base64Decode(ByVal pToDecode As String) As String
        If (String.IsNullOrEmpty(pToDecode)) Then
            Return String.Empty
        End If
        Return System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(pToDecode))
    End Function

#End Region
End Class
