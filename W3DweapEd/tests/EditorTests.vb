''' <summary>
''' The editor's jobs, driving frmMain under Xvfb. The test folder is the program's folder: it holds
''' XomAccess.dll, the Scripting stand-in and the stub archive, which each test copies afresh to
''' Data\WeapTwk.xom.
''' </summary>
Public Class EditorTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own fresh Data folder and
    ''' archive copy.
    ''' </summary>
    Private ReadOnly DataPath As String = IO.Path.Combine(Application.StartupPath, "Data")
    Private ReadOnly Original() As Byte = IO.File.ReadAllBytes(IO.Path.Combine(Application.StartupPath, "WeapTwk.xom"))
    Private Form As frmMain

    Public Sub New()
        ' Deleting the whole folder also removes any WeapTwk_default.xom or WeapTwk.old left by an
        ' earlier test, so first-start behaviour is tested from nothing.
        If IO.Directory.Exists(DataPath) Then IO.Directory.Delete(DataPath, True)
        IO.Directory.CreateDirectory(DataPath)
        IO.File.WriteAllBytes(DataFile("WeapTwk.xom"), Original)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Form stays Nothing in tests that never call Start, such as the helper test.
        If Form IsNot Nothing Then Form.Dispose()
    End Sub

    Private Function DataFile(ByVal Name As String) As String
        Return IO.Path.Combine(DataPath, Name)
    End Function

    ''' <summary>
    ''' Showing the form runs its Load handler, which opens the archive; setting SelectedItem
    ''' afterwards builds that weapon's option controls.
    ''' </summary>
    Private Sub Start(Optional ByVal Weapon As String = Nothing)
        Form = New frmMain
        Form.Show()
        If Weapon IsNot Nothing Then Form.lstWeaps.SelectedItem = Weapon
    End Sub

    ''' <summary>The check box with this caption, or the box below the label with it.</summary>
    Private Function OptionBox(ByVal Caption As String) As Control
        Dim Controls As Control.ControlCollection = Form.grpOptions.Controls
        For i As Integer = 0 To Controls.Count - 1
            ' A number or text option is a label followed by its box in the collection, so a label
            ' match returns the next control; a check box carries the caption itself. No match
            ' gives Nothing, which the tests use to show that an option is hidden.
            If Controls(i).Text = Caption Then Return If(TypeOf Controls(i) Is Label, Controls(i + 1), Controls(i))
        Next
        Return Nothing
    End Function

    ''' <summary>Types NewText into an option's box and leaves it.</summary>
    Private Sub Edit(ByVal Caption As String, ByVal NewText As String)
        ' The box must have focus before the text changes, and focus then moves to lstWeaps,
        ' because number values are checked and written only when the box is left.
        OptionBox(Caption).Focus()
        OptionBox(Caption).Text = NewText
        Form.lstWeaps.Focus()
    End Sub

    Private Function Checked(ByVal Caption As String) As CheckBox
        ' Returns Nothing when no control has the caption.
        Return CType(OptionBox(Caption), CheckBox)
    End Function

    <Fact> Public Sub Start_ListsEveryWeaponSortedWithoutUtilitiesAndKeepsTheFirstDefaultCopy()
        Start()
        ' Items come back in alphabetical order.
        Assert.Equal({"Weapon Bazooka", "Weapon ClusterGrenade", "Weapon FirePunch", "Weapon HomingMissile", "Weapon Sheep", "Weapon Shotgun", "Weapon SkipGo", "Weapon SuperSheep"}, Form.lstWeaps.Items.Cast(Of String)())
        ' The first start copies the archive byte for byte to WeapTwk_default.xom.
        Assert.Equal(Original, IO.File.ReadAllBytes(DataFile("WeapTwk_default.xom")))

        WPack("kWeaponBazooka->LifeTime") = "4200"
        WPack.Save()
        Form.Dispose()
        Start()
        ' A later start leaves the default copy untouched, even after a changed archive was saved.
        Assert.Equal(Original, IO.File.ReadAllBytes(DataFile("WeapTwk_default.xom")))
        Assert.Equal("4200", WPack("kWeaponBazooka->LifeTime"))
    End Sub

    <Fact> Public Sub Start_WithoutTheArchive_ShowsBothErrorsAndCloses()
        ' Without the archive, Load fails, and the form is closed from inside its own Load
        ' handler.
        IO.File.Delete(DataFile("WeapTwk.xom"))
        Using Answer As New MsgBoxAnswer
            Try
                Start()
            Catch ex As NullReferenceException
                ' Mono's SetMenu, on the form that its Load handler closed.
            End Try
            ' MsgBoxAnswer records the text of every message box shown while it is alive.
            Assert.Equal(2, Answer.Shown.Count)
            Assert.EndsWith("WeapTwk.xom' could not be opened!", Answer.Shown(0))
            Assert.Equal("SaveGame File not found!: Please make sure you have this Tool in your Worms3D main folder!", Answer.Shown(1))
        End Using
        Assert.True(Form.IsDisposed)
    End Sub

    <Fact> Public Sub ChooseWeapon_ShowsItsKindAndOneControlPerKnownOption()
        Start("Weapon Bazooka")
        Assert.Equal("Explosive Weapon Bazooka", Form.txtWeapType.Text)
        ' Bazooka has no bomblet weapon name, so UseBomblet is false and none of the four bomblet
        ' number options is built.
        Assert.Equal(28, Form.grpOptions.Controls.Count)
        Assert.IsType(Of clsW3DOptionNumber)(OptionBox("Worm Damage Radius").Tag)
        Assert.Equal("2.5", OptionBox("Worm Damage Radius").Text)
        Assert.Equal("5000", OptionBox("Life Time").Text)
        Assert.True(Checked("Is affected by Wind").Checked)
        Assert.False(Checked("Is affected by Gravity").Checked)
        Assert.Null(OptionBox("Number of Bomblets"))

        Form.lstWeaps.SelectedItem = "Weapon ClusterGrenade"
        ' 36 - 28 = 8: the four bomblet number options now appear, each as a label plus a box.
        Assert.Equal(36, Form.grpOptions.Controls.Count)
        Assert.Equal("5", OptionBox("Number of Bomblets").Text)
        Assert.Equal("0.75", OptionBox("Bomblet max cone Angle").Text)
        Assert.Equal("12.5", OptionBox("Bomblet max Speed").Text)
        Assert.Equal("4", OptionBox("Bomblet min Speed").Text)
        ' BombletWeaponName is skipped by AddOption2 whatever its value.
        Assert.Null(OptionBox("Bomblet Weapon Name"))

        For Each Label As String In {"Basic Weapon SkipGo", "Jumping Weapon Sheep", "Homing Weapon HomingMissile", "Flying Weapon SuperSheep", "Melee Weapon FirePunch", "Gun Weapon Shotgun"}
            ' "Basic Weapon SkipGo" becomes the list item "Weapon SkipGo"; the text box shows the
            ' kind in front of it.
            Form.lstWeaps.SelectedItem = Label.Substring(Label.IndexOf("Weapon "))
            Assert.Equal(Label, Form.txtWeapType.Text)
        Next
        Assert.Equal("2", OptionBox("Number of Bullets").Text)
        ' Built from bCanDamageLand; a check box means its type is Boolean or BigBoolean.
        Assert.IsType(Of CheckBox)(OptionBox("Can Damage Land"))
    End Sub

    <Fact> Public Sub EditOption_WritesNumbersOnLeavingAndCheckBoxesAtOnce()
        Start("Weapon Bazooka")
        Edit("Worm Damage Radius", "3.75")
        Assert.Equal("3.75", WPack("kWeaponBazooka->WormDamageRadius"))
        Assert.True(WPack.isUnsaved)
        ' Unlike number boxes, a check box writes its value as soon as it changes, as "true" or
        ' "false".
        Checked("Is affected by Wind").Checked = False
        Assert.Equal("false", WPack("kWeaponBazooka->IsAffectedByWind"))
        Using Answer As New MsgBoxAnswer
            ' Non-numeric text is refused with a message, and the stored value stays 5000.
            Edit("Life Time", "soon")
            Assert.Equal({"Error: You have to enter a numeric Value!"}, Answer.Shown)
        End Using
        ' The rejected edit and the other edits leave all other values of the weapon as they were.
        Assert.Equal("5000", WPack("kWeaponBazooka->LifeTime"))
        Assert.Equal("50", WPack("kWeaponBazooka->WormDamageMagnitude"))
        Assert.Equal("BazookaCam", WPack("kWeaponBazooka->CameraId"))
        Assert.Equal("24.75", WPack("kWeaponBazooka->ArmingRadius"))
    End Sub

    <Fact> Public Sub Save_WritesTheChangesAndKeepsTheFormerFileAsOld()
        Start("Weapon Bazooka")
        Edit("Worm Damage Radius", "3.75")
        ' The first save keeps the untouched archive as WeapTwk.old.
        Form.butSave.PerformClick()
        Assert.False(WPack.isUnsaved)
        Assert.Equal(Original, IO.File.ReadAllBytes(DataFile("WeapTwk.old")))
        Dim Saved() As Byte = IO.File.ReadAllBytes(DataFile("WeapTwk.xom"))
        Edit("Life Time", "4200")
        Form.mnuSave.PerformClick()
        ' After a second save, .old holds the bytes of the first save, so it is always the file as
        ' it was before the latest save.
        Assert.Equal(Saved, IO.File.ReadAllBytes(DataFile("WeapTwk.old")))

        ' A separate package reads the file again, proving that both edits reached disk.
        Dim Pack As New Hazard.Worms3D.clsW3DPackage
        Assert.True(Pack.Load(DataFile("WeapTwk.xom")))
        Assert.Equal("3.75", Pack("kWeaponBazooka->WormDamageRadius"))
        Assert.Equal("4200", Pack("kWeaponBazooka->LifeTime"))
    End Sub

    <Fact> Public Sub RestoreDefault_PutsTheDefaultCopysValuesIntoTheControlsAndTheArchive()
        Start("Weapon Bazooka")
        Edit("Worm Damage Radius", "3.75")
        Form.butSave.PerformClick()
        Checked("Is affected by Wind").Checked = False
        Form.butRestore.PerformClick()
        ' Restore gives 2.5, not the saved 3.75, so it reads the default copy rather than the last
        ' saved archive.
        Assert.Equal("2.5", OptionBox("Worm Damage Radius").Text)
        Assert.True(Checked("Is affected by Wind").Checked)
        Assert.Equal("2.5", WPack("kWeaponBazooka->WormDamageRadius"))
        Assert.Equal("true", WPack("kWeaponBazooka->IsAffectedByWind"))
        Assert.Equal("5000", WPack("kWeaponBazooka->LifeTime"))
    End Sub

    <Fact> Public Sub Exit_AsksToSaveOnlyUnsavedChanges()
        Start()
        Using Answer As New MsgBoxAnswer("Cancel")
            ' Nothing is unsaved, so the form closes without asking.
            Form.butCancel.PerformClick()
            Assert.True(Form.IsDisposed)
            Assert.Empty(Answer.Shown)
        End Using

        Start("Weapon Bazooka")
        Edit("Life Time", "4200")
        Using Answer As New MsgBoxAnswer("Cancel")
            Form.Close()
            Assert.Equal({"Unsaved Data: Do you want to save your Changes before Exit?"}, Answer.Shown)
        End Using
        ' Cancel keeps the form open and the edit in memory.
        Assert.False(Form.IsDisposed)
        Assert.Equal("4200", WPack("kWeaponBazooka->LifeTime"))
        Using Answer As New MsgBoxAnswer("No")
            Form.mnuExit.PerformClick()
            Assert.Single(Answer.Shown)
        End Using
        Assert.True(Form.IsDisposed)
        ' "No" closes without saving, leaving the archive as it was at the start.
        Assert.Equal(Original, IO.File.ReadAllBytes(DataFile("WeapTwk.xom")))

        Start("Weapon Bazooka")
        Edit("Life Time", "4200")
        Using Answer As New MsgBoxAnswer("Yes")
            Form.butCancel.PerformClick()
            Assert.Single(Answer.Shown)
        End Using
        Assert.True(Form.IsDisposed)
        ' "Yes" saves before closing: the untouched archive becomes .old and the unsaved flag is
        ' cleared.
        Assert.Equal(Original, IO.File.ReadAllBytes(DataFile("WeapTwk.old")))
        Assert.False(WPack.isUnsaved)
    End Sub

    <Fact> Public Sub Helpers_FindAStringInUnsortedBytesAndInvertBlack()
        Dim Bytes() As Byte = Text.Encoding.ASCII.GetBytes("xxCTNRabcCTNRzC")
        ' findString2 gives a zero-based index: it finds the first match at 2, starting at 3 it
        ' skips to 9, and from 10 only a lone "C" remains, so it returns -1.
        Assert.Equal(2, modFile.findString2(Bytes, 0, "CTNR"))
        Assert.Equal(9, modFile.findString2(Bytes, 3, "CTNR"))
        Assert.Equal(-1, modFile.findString2(Bytes, 10, "CTNR"))
        ' With True, red 0 becomes 255, green 255 becomes 1 and blue 128 stays 128.
        Assert.Equal(Drawing.Color.FromArgb(255, 1, 128), modGraph.Negative(Drawing.Color.FromArgb(0, 255, 128), True))
    End Sub

    <Fact> Public Sub About_ShowsTheProgramNameAndVersion()
        Start()
        Using Answer As New MsgBoxAnswer
            Form.mnuAbout.PerformClick()
            ' The About text begins with ProgramName followed by a line break.
            Assert.StartsWith("About: Worms 3D Weapon Editor 1.2" & vbCrLf, Answer.Shown.Single())
        End Using
    End Sub
End Class
