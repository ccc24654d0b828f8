Imports nsEngine
Imports nsEngine.Activation

' The engine keeps its state in module-level fields (temp_router, gblUserPath, device counts),
' which the tests set; running test classes side by side would let them overwrite each other's.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SystemManagerTests

    <Fact>
    Public Sub ActivationCheck_WithoutLicenceFiles_LeavesTheEngineInDemoMode()
        Dim manager As New SystemManager()

        Assert.True(manager.IsDemo)
        Assert.Equal(ProductVersionType.DEMO, manager.ProductVersion)
        Assert.False(manager.IsPrimaryLicenseKeyValid())
        Assert.False(manager.IsDalnoDexRestricted)
        Assert.True([global].DemoMode)
    End Sub

    ''' <summary>
    ''' No product key ships: a CCNP version file, a current time.lic and a licence fitting the
    ''' command set, each encrypted with an all-zero key, are refused (also with demomode off in
    ''' Setup.ini, which leads the check to the command-set licence) and the engine runs the demo.
    ''' </summary>
    <Fact>
    Public Sub ActivationCheck_RefusesLicenceFilesEncryptedWithAZeroKey()
        Dim configHome As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "nsengine-" & Guid.NewGuid().ToString("N"))
        Dim user As String = IO.Path.Combine(dir, "Selnero Software", "Selnero NetSim")
        IO.Directory.CreateDirectory(user)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir)
        Try
            IO.File.WriteAllText(IO.Path.Combine(user, "mscon43.dll"), "commands")
            [global].saveini("General", "demomode", "false", IO.Path.Combine(user, "Setup.ini"))
            Dim write As Action(Of String, String) = Sub(name, xml)
                                                        Dim data() As Byte = Text.Encoding.UTF8.GetBytes(xml)
                                                        Using aes As New Security.Cryptography.RijndaelManaged
                                                            IO.File.WriteAllBytes(IO.Path.Combine(user, name), aes.CreateEncryptor(New Byte(31) {}, New Byte(15) {}).TransformFinalBlock(data, 0, data.Length))
                                                        End Using
                                                    End Sub
            write("version.xml.enc", "<products><product type=""1"" sku=""CIS-NS-CCNP-07"" activationkey=""K"" activated=""true""/></products>")
            write("time.lic", "<lic lastvalidated=""" & Date.Now.ToString("s") & """ offlinedays=""30"" gracedays=""60""/>")
            write("mscon43.lic", "<lic datetimecreated=""" & IO.File.GetLastWriteTimeUtc(IO.Path.Combine(user, "mscon43.dll")).ToString("s") & """/>")
            Assert.Equal(ProductVersionType.DEMO, New SystemManager().ProductVersion)
        Finally
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", configHome)
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ClearingRegistration_ReturnsToTheDemoProductAndCommandSet()
        [global].gblUserPath = IO.Path.GetTempPath() & "nsengine-" & Guid.NewGuid().ToString("N") & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory([global].gblUserPath)
        Try
            [global].SingleProductVersion = ProductVersionType.CCNA
            [global].useDemoCommandSet = False
            Registration.ClearRegistrationInformation()
            Assert.Equal(ProductVersionType.DEMO, [global].SingleProductVersion)
            Assert.Equal("CIS-NS-DEMO-05", [global].gblProductSku)
            Assert.True([global].useDemoCommandSet)
            Assert.Equal("true", [global].loadini("General", "demomode", [global].gblUserPath & "Setup.ini"))
        Finally
            IO.Directory.Delete([global].gblUserPath, True)
        End Try
    End Sub

End Class
