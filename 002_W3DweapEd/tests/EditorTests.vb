''' <summary>
''' The editor's jobs, driving frmMain under Xvfb. The test folder is the program's folder: it holds
''' XomAccess.dll, the Scripting stand-in and the stub archive, which each test copies afresh to
''' Data\WeapTwk.xom.
''' </summary>
Public Class EditorTests
    Implements IDisposable

    Private ReadOnly DataPath As String = IO.Path.Combine(Application.StartupPath, "Data")
    Private Form As frmMain

    Public Sub New()
        If IO.Directory.Exists(DataPath) Then IO.Directory.Delete(DataPath, True)
        IO.Directory.CreateDirectory(DataPath)
        IO.File.Copy(IO.Path.Combine(Application.StartupPath, "WeapTwk.xom"), DataFile("WeapTwk.xom"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then Form.Dispose()
    End Sub

    Private Function DataFile(ByVal Name As String) As String
        Return IO.Path.Combine(DataPath, Name)
    End Function

    Private Function Started() As frmMain
        Form = New frmMain
        Form.Show()
        Return Form
    End Function

    <Fact> Public Sub Start_ListsEveryWeaponSortedWithoutUtilitiesAndKeepsADefaultCopy()
        Started()
        Assert.Equal({"Weapon Bazooka", "Weapon ClusterGrenade", "Weapon FirePunch", "Weapon HomingMissile", "Weapon Sheep", "Weapon Shotgun", "Weapon SkipGo", "Weapon SuperSheep"}, Form.lstWeaps.Items.Cast(Of String)())
        Dim Original() As Byte = IO.File.ReadAllBytes(DataFile("WeapTwk.xom"))
        Assert.Equal(Original, IO.File.ReadAllBytes(DataFile("WeapTwk_default.xom")))
    End Sub
End Class
