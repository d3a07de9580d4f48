''' <summary>
''' The library's jobs, through clsW3DPackage as a caller uses it, on the stub archive
''' stubs/game/Data/WeapTwk.xom (copied beside the tests as WeapTwk.xom).
''' </summary>
Public Class PackageTests
    Private ReadOnly Stub As String = IO.Path.Combine(Application.StartupPath, "WeapTwk.xom")

    Private Function Loaded(Optional ByVal File As String = Nothing) As clsW3DPackage
        Dim Pack As New clsW3DPackage
        Assert.True(Pack.Load(If(File, Stub)))
        Return Pack
    End Function

    <Fact> Public Sub Load_FindsEachWeaponByNameWithItsKindAndValues()
        Dim Pack = Loaded()
        Assert.Equal("BaseWeaponContainer", Pack.GetContainerType("kWeaponSkipGo"))
        Assert.Equal("PayloadWeaponPropertiesContaine", Pack.GetContainerType("kWeaponBazooka"))
        Assert.Equal("JumpingPayloadWeaponPropertiesC", Pack.GetContainerType("kWeaponSheep"))
        Assert.Equal("HomingPayloadWeaponPropertiesCo", Pack.GetContainerType("kWeaponHomingMissile"))
        Assert.Equal("FlyingPayloadWeaponPropertiesCo", Pack.GetContainerType("kWeaponSuperSheep"))
        Assert.Equal("GunWeaponPropertiesContainer", Pack.GetContainerType("kWeaponShotgun"))
        Assert.Equal("MeleeWeaponPropertiesContainer", Pack.GetContainerType("kWeaponFirePunch"))
        Assert.Equal("Bazooka", Pack("kWeaponBazooka->DisplayName"))
        Assert.Equal("7.25", Pack("kWeaponSuperSheep->FlyingSpeed"))
        Assert.Equal("6.5", Pack("kWeaponSheep->MaxDrop"))
        Assert.Equal("1.5", Pack("kWeaponFirePunch->Radius"))
        Assert.Equal("2", Pack("kWeaponShotgun->NumberOfBullets"))
        Assert.False(Pack.isUnsaved)
    End Sub
End Class
