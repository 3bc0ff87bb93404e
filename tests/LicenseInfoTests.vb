<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The tests run with MONO_REGISTRY_PATH pointing at a folder of their own (see README.md).
Public Class LicenseInfoTests

    ''' <summary>
    ''' Each default is an unusual value (7, True, 2003), so a getter can pass only by returning the
    ''' default it was given, not by reading something.
    ''' </summary>
    Private Shared Sub AssertNoLicense()
        Assert.False(LicenseInfo.IsLicenseFileInstalled)
        Assert.Empty(LicenseInfo.GetRawValues)
        Assert.Equal("none", LicenseInfo.GetString(LicenseInfo.SerialNumberKey, "none"))
        Assert.Equal(7, LicenseInfo.GetInteger(LicenseInfo.SitePrimaryKey, 7))
        Assert.True(LicenseInfo.GetBoolean(LicenseInfo.IsUnlimitedLicenseKey, True))
        Assert.Equal(#1/2/2003#, LicenseInfo.GetDateTime(LicenseInfo.ExpirationDateKey, #1/2/2003#))
    End Sub

    <Fact>
    Public Sub NoLicenseInstalledGivesDefaults()
        AssertNoLicense()
    End Sub

    <Fact>
    Public Sub LicenseAssemblyPathWithoutLicenseGivesDefaults()
        ' The test assembly holds no licence, so pointing at it must still give every default. The
        ' path is reset in Finally because it is shared static state.
        LicenseInfo.LicenseAssemblyPath = GetType(LicenseInfoTests).Assembly.Location
        Try
            AssertNoLicense()
        Finally
            LicenseInfo.LicenseAssemblyPath = String.Empty
        End Try
    End Sub

    <Fact>
    Public Sub StrataFrameLicensePathFollowsInstallPath()
        ' Passing False lets the delete succeed whether or not the key exists. Without
        ' InstallPath, the expected result is the relative path alone.
        Registry.LocalMachine.DeleteSubKeyTree("Software\VelmeNex\StrataFrame", False)
        Assert.Equal("License\VelmeNex License.dll", LicenseInfo.GetStrataFrameLicensePath)

        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\VelmeNex\StrataFrame")
            Key.SetValue("InstallPath", "/opt/StrataFrame")
        End Using
        Try
            ' "/opt/StrataFrame" is joined to "License\VelmeNex License.dll" by one backslash, and
            ' its forward slashes are kept as they are.
            Assert.Equal("/opt/StrataFrame\License\VelmeNex License.dll", LicenseInfo.GetStrataFrameLicensePath)
        Finally
            Registry.LocalMachine.DeleteSubKeyTree("Software\VelmeNex\StrataFrame")
        End Try
    End Sub
End Class
