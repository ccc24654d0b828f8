Imports System.IO
Imports LicenseServerInterop

''' <summary>The licence-server host's calls, refused by the licence stand-in.</summary>
<Collection("licence stand-in")>
Public Class LicenseServerReportingTests
    Implements IClassFixture(Of LicenseServerFixture)

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "lsi-" & Guid.NewGuid().ToString("N"))

    Public Sub New(ByVal server As LicenseServerFixture)
        UseTestConfiguration()
        Directory.CreateDirectory(_dir)
    End Sub

    ''' <summary>The report is refused, so it stays on disk to be sent again.</summary>
    <Fact>
    Public Sub ReportIsRefusedAndKept()
        Dim reporting As New LicenseServerReporting
        Dim report As String = Path.Combine(_dir, "report.dat")
        Assert.True(reporting.logLicenseActivity(report, "CORP1", "student", "10.0.0.5", 3600, "2026-12-01 10:00:00", 30, 10))
        Assert.False(reporting.sendReportToService(report))
        Assert.True(File.Exists(report))
    End Sub

    <Fact>
    Public Sub ShutdownLicenseFilesAndPurchaseAreRefused()
        Dim reporting As New LicenseServerReporting
        Dim licenses As String = Path.Combine(_dir, "users.lic")
        Assert.False(reporting.shutdownLicenseServer("CORP1", "admin", "pw"))
        Assert.False(reporting.retrieveUserLicenseFile(licenses, "CORP1", "admin", "pw"))
        Assert.False(File.Exists(licenses))
        File.WriteAllText(licenses, "licences")
        Assert.False(reporting.uploadUserLicensesFile(licenses, "CORP1", "admin", "pw"))
        Assert.Equal(-1, reporting.customerPurchasedProduct("40050", "admin", "pw"))
    End Sub

    ''' <summary>Activity logged twice comes back, decrypted, as one report with both entries.</summary>
    <Fact>
    Public Sub ActivityAndCorpCodeRoundTrip()
        Dim reporting As New LicenseServerReporting
        Dim report As String = Path.Combine(_dir, "report.dat"), corp As String = Path.Combine(_dir, "corp.log")
        reporting.logLicenseActivity(report, "CORP1", "ann", "10.0.0.5", 60, "2026-12-01 10:00:00", 30, 10)
        reporting.logLicenseActivity(report, "CORP1", "bob", "10.0.0.6", 120, "2026-12-01 11:00:00", 30, 9)
        Dim back As LicenseServerReportType = CType(reporting.deserialize(reporting.decryptSerializedBytes(File.ReadAllBytes(report))), LicenseServerReportType)
        Assert.Equal("CORP1", back.corporateCode)
        Assert.Equal({"ann", "bob"}, back.licenseInfo.Cast(Of licenseInfoType).Select(Function(i) i.username))
        Assert.True(reporting.logCorpCode(corp, "CORP-7731"))
        Assert.NotEqual("CORP-7731", File.ReadAllText(corp))
        Assert.Equal("CORP-7731", reporting.returnCorpCode(corp))
    End Sub
End Class
