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
