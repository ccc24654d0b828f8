Imports System.IO
Imports CytaFen

''' <summary>Activation and content authorisation through Activation, refused by the licence stand-in.</summary>
<Collection("licence stand-in")>
Public Class ActivationTests
    Implements IClassFixture(Of LicenseServerFixture)

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "cytafen-" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal server As LicenseServerFixture)
        Directory.CreateDirectory(_dir)
    End Sub

    <Fact>
    Public Sub ActivationIsRefused()
        Dim act As New Activation
        Dim data As New ActivationData With {.Username = "user@example.com", .UserPass = "pw", .ActivationKey = "KEY-1", .ProductSku = "CIS-NS-200125-01"}
        Assert.Equal(Activation.NetsimActivationResponseCodes.AccountNotFound, act.SelneroAccount("user@example.com", "pw", ""))
        Dim r As ActivationResponse = CType(act.UpdateVersion(New ArrayList From {data})(0), ActivationResponse)
        Assert.NotEqual(Activation.NetsimActivationResponseCodes.ValidAccount, r.ResponseCode)
        Assert.Equal("KEY-1", r.ActivationKey)
        Dim versionFile As String = Path.Combine(_dir, "version.xml.enc")
        Assert.False(act.UpdateVersionFileFromOnline(New ArrayList From {data}, versionFile))
        Assert.False(act.CreateTimeLicense("user@example.com", "pw", data.ProductSku, data.ActivationKey, Path.Combine(_dir, "time.lic"), False))
        Assert.False(File.Exists(versionFile))
        Assert.Equal(0, act.GetProductInfo("user@example.com", "pw", "11").Count)
    End Sub

    <Fact>
    Public Sub ContentAuthorisationAndCommandSetAreRefused()
        Dim act As New Activation
        Dim commandSet As String = Path.Combine(_dir, "mscon43.dll"), license As String = Path.Combine(_dir, "mscon43.lic")
        Assert.Equal(3, act.IsAuthorizedForContentUpdate("user@example.com", "pw", "CIS-NS-200125-01", False))
        Assert.False(act.DownloadCommandSet("user@example.com", "pw", "CIS-NS-200125-01", commandSet, False))
        Assert.False(File.Exists(commandSet))
        File.WriteAllText(commandSet, "commands")
        Assert.False(act.RetrieveCommandSetActivation("user@example.com", "pw", "CIS-NS-200125-01", commandSet, license, False))
        Assert.False(File.Exists(license))
    End Sub

    ''' <summary>
    ''' The rule behind the command-set licence: the set's hash must equal, byte for byte and in
    ''' full, the hash the licence was issued for; a changed set or part of the hash does not.
    ''' </summary>
    <Fact>
    Public Sub CommandSetHashMustEqualTheHashItWasIssuedFor()
        Dim commandSet As String = Path.Combine(_dir, "mscon43.dll")
        File.WriteAllText(commandSet, "router config commands v1")
        Dim issuedFor() As Byte = HashUtility.ComputeHash(commandSet, HashUtility.HashAlgorithmEnum.MD5)
        Assert.True(HashUtility.CompareHashes(HashUtility.ComputeHash(commandSet, HashUtility.HashAlgorithmEnum.MD5), issuedFor))
        Assert.False(HashUtility.CompareHashes(HashUtility.ComputeHash(commandSet, HashUtility.HashAlgorithmEnum.MD5), issuedFor.Take(8).ToArray()))
        File.WriteAllText(commandSet, "router config commands v2")
        Assert.False(HashUtility.CompareHashes(HashUtility.ComputeHash(commandSet, HashUtility.HashAlgorithmEnum.MD5), issuedFor))
    End Sub

    <Fact>
    Public Sub MissingTimedLicenseIsAFileError()
        Assert.Equal(Activation.TimedLicenseFileCodes.FileError, New Activation().ValidateTimedLicense(Path.Combine(_dir, "time.lic")))
    End Sub
End Class
