''' <summary>
''' The library's jobs, through clsW3DPackage as a caller uses it, on the stub archive
''' stubs/game/Data/WeapTwk.xom (copied beside the tests as WeapTwk.xom).
''' </summary>
Public Class PackageTests
    ''' <summary>
    ''' Tests that change or save the archive work on a copy made by CopyOfStub, so this file keeps
    ''' its bytes; the Save test compares its ".old" file against it.
    ''' </summary>
    Private ReadOnly Stub As String = IO.Path.Combine(Application.StartupPath, "WeapTwk.xom")

    ''' <summary>
    ''' Load returns False only when the file cannot be opened. A parse that stops with a message
    ''' still returns True, so this helper also gives the partly read packages the abort tests
    ''' check.
    ''' </summary>
    Private Function Loaded(Optional ByVal File As String = Nothing) As clsW3DPackage
        Dim Pack As New clsW3DPackage
        Assert.True(Pack.Load(If(File, Stub)))
        Return Pack
    End Function

    ''' <summary>
    ''' A copy of the stub archive in a folder of its own; with Find, the byte at Offset from the
    ''' first Find in the file is set to Value.
    ''' </summary>
    Private Function CopyOfStub(Optional ByVal Find As String = Nothing, Optional ByVal Offset As Integer = 0, Optional ByVal Value As Byte = 0) As String
        ' Each byte decodes to exactly one ASCII character, so the index IndexOf finds in the
        ' string is also the byte's offset in the file.
        Dim Bytes() As Byte = IO.File.ReadAllBytes(Stub)
        If Find IsNot Nothing Then Bytes(Text.Encoding.ASCII.GetString(Bytes).IndexOf(Find) + Offset) = Value
        ' The fresh folder keeps the ".old" and "Other.xom" files that Save writes apart from
        ' those of other tests.
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(Folder)
        IO.File.WriteAllBytes(IO.Path.Combine(Folder, "WeapTwk.xom"), Bytes)
        Return IO.Path.Combine(Folder, "WeapTwk.xom")
    End Function

    ''' <summary>
    ''' An archive of an XDataBank whose Count references all point at one TeamPersistDataContainer
    ''' with RoundsWon, the archive's last byte. The references have no name (string 0).
    ''' </summary>
    Private Function ManyReferences(ByVal Count As Integer, Optional ByVal RoundsWon As Byte = 7) As String
        ' The blocks mirror the layout Load reads. The MOIK header is 4 + 60 = 64 bytes. Each TYPE
        ' block is 4 bytes of marker, two Int32 values, 20 zero bytes and a 32-byte name, also 64
        ' bytes. The second Int32, at +8, is how many containers of that type follow. Containers
        ' are numbered in file order: O:1 is the bank, O:2 to O:Count+1 are the references, and
        ' O:Count+2 is the target.
        Dim Data As New IO.MemoryStream
        Dim Out As New IO.BinaryWriter(Data)
        ' This writes the inverse of getVarNum. For example, 389 is written as &H80 + 389 Mod 128
        ' = &H85 and then 389 \ 128 = 3. Reading them back gives 133 + (3 - 1) * 128 = 389. Values
        ' below 128 take one byte.
        Dim VarNum = Sub(Value As Integer)
                         If Value < &H80 Then Out.Write(CByte(Value)) Else Out.Write({CByte(&H80 + Value Mod &H80), CByte(Value \ &H80)})
                     End Sub
        Out.Write(Text.Encoding.ASCII.GetBytes("MOIK")) : Out.Write(New Byte(59) {})
        For Each Block In {("XDataBank", 1), ("XContainerResourceDetails", Count), ("TeamPersistDataContainer", 1)}
            Out.Write(Text.Encoding.ASCII.GetBytes("TYPE")) : Out.Write(0) : Out.Write(Block.Item2) : Out.Write(New Byte(19) {})
            Out.Write(Text.Encoding.ASCII.GetBytes(Block.Item1.PadRight(32, ChrW(0))))
        Next
        ' The bank's fourth byte after the marker is its Section, here 1. It is followed by the
        ' reference count and the container numbers of the references, 2 to Count+1.
        Out.Write(Text.Encoding.ASCII.GetBytes("CTNR")) : Out.Write(New Byte() {0, 0, 0, 1}) : VarNum(Count)
        For i As Integer = 2 To Count + 1 : VarNum(i) : Next
        For i As Integer = 1 To Count
            ' Each reference stores Value, the target's container number Count+2, then 0 for Name
            ' and 1 for Flags. With no STRS block, string 0 reads as Nothing and is drawn as "Name
            ' = ". From Count 126 on, Count+2 reaches 128 and takes two bytes; for 251 these are
            ' &HFD &H01.
            Out.Write(Text.Encoding.ASCII.GetBytes("CTNR")) : Out.Write(New Byte(2) {}) : VarNum(Count + 2) : Out.Write(New Byte() {0, 1})
        Next
        Out.Write(Text.Encoding.ASCII.GetBytes("CTNR")) : Out.Write(New Byte() {0, 0, 0, RoundsWon})
        Dim File As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.File.WriteAllBytes(File, Data.ToArray())
        Return File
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
        ' A last byte of "C" starts no further CTNR marker.
        Assert.Equal("67", Loaded(ManyReferences(1, AscW("C"c)))("O:3->RoundsWon"))
    End Sub

    <Fact> Public Sub Load_StopsWithAMessageOnAMissingFileAnUnknownBlockOrAnUndeclaredContainer()
        Using Answer As New MsgBoxAnswer
            ' This message comes from the file loader, not from Load's parsing. The MsgBoxAnswer
            ' records it as "caption: text".
            Assert.False(New clsW3DPackage().Load(IO.Path.Combine(Application.StartupPath, "Missing.xom")))
            Assert.EndsWith("Missing.xom' could not be opened!", Answer.Shown(0))

            ' Renaming the first GUID marker to XUID stops the block loop before any CTNR is read.
            ' No container exists afterwards, so even the first weapon is unknown.
            Dim Pack = Loaded(CopyOfStub("GUID", 0, AscW("X"c)))
            Assert.Equal("Error: Package aborted cause of an Unknown Base Node: XUID", Answer.Shown(1))
            Assert.False(Pack.HasVariable("kWeaponSkipGo->DisplayName"))

            ' The last CTNR block is the Melee weapon's; with no Melee container declared, it is one
            ' too many.
            Pack = Loaded(CopyOfStub("MeleeWeaponPropertiesContainer", 8 - 32, 0))
            Assert.Equal("Error: Container processing aborted cause of a unspecified Container!", Answer.Shown(2))
            Assert.Equal("25", Pack("kWeaponShotgun->WormDamageMagnitude"))
            Assert.False(Pack.HasVariable("kWeaponFirePunch->Radius"))
            ' This count shows that each of the three cases showed exactly one message.
            Assert.Equal(3, Answer.Shown.Count)
        End Using
    End Sub

    <Fact> Public Sub Variable_ReadsEachKindOfValueByNameOrPosition()
        Dim Pack = Loaded()
        Assert.Equal("2.5", Pack("kWeaponBazooka->WormDamageRadius"))
        Assert.Equal("true", Pack("kWeaponBazooka->IsAffectedByWind"))
        Assert.Equal("false", Pack("kWeaponClusterGrenade->IsAffectedByWind"))
        Assert.Equal("5000", Pack("kWeaponBazooka->LifeTime"))
        Assert.Equal("3", Pack("kWeaponBazooka->RumbleLight"))
        Assert.Equal("Bazooka_AnimDraw", Pack("kWeaponBazooka->AnimDraw"))
        Assert.Equal("-1.25", Pack("kWeaponBazooka->FirstPersonOffset->y"))
        Assert.Equal("2", Pack("kWeaponBazooka->FirstPersonOffset->z"))
        ' O:4 is the reference named kWeaponBazooka, and its Value is 13, the container number of
        ' the weapon itself. So O:13 and kWeaponBazooka address the same container.
        Assert.Equal("13", Pack("O:4->Value"))
        Assert.Equal("kWeaponBazooka", Pack("O:4->Name"))
        Assert.Equal("Bazooka", Pack("O:13->DisplayName"))
        ' Strings numbered 128 and more take two bytes, and the next field follows them.
        Assert.Equal("Shotgun_DischargeFX", Pack("kWeaponShotgun->DischargeFX"))
        Assert.Equal("Shotgun_DischargeEndFX", Pack("kWeaponShotgun->DischargeEndFX"))
        Using Answer As New MsgBoxAnswer
            ' The getter's Catch leaves its result unset, so an unknown property reads as Nothing
            ' after the message.
            Assert.Null(Pack("kWeaponBazooka->NoSuchField"))
            Assert.Equal({"Error: Property 'kWeaponBazooka->NoSuchField' not found!"}, Answer.Shown)
        End Using
    End Sub

    <Fact> Public Sub Variable_SkipsCameraIdWhereHasCameraIdIsFalse()
        Dim Pack = Loaded()
        Assert.Equal("true", Pack("kWeaponBazooka->#hasCameraID#"))
        Assert.Equal("BazookaCam", Pack("kWeaponBazooka->CameraId"))
        Assert.Equal("Bazooka_PayloadGraphicsResourceID", Pack("kWeaponBazooka->PayloadGraphicsResourceID"))
        Assert.Equal("false", Pack("kWeaponClusterGrenade->#hasCameraID#"))
        Assert.Equal("ClusterGrenade_PayloadGraphicsResourceID", Pack("kWeaponClusterGrenade->PayloadGraphicsResourceID"))
        Assert.Equal("4", Pack("kWeaponClusterGrenade->BombletMinSpeed"))
        Using Answer As New MsgBoxAnswer
            ' When #hasCameraID# is false, CameraId is not a property of that container. Both the
            ' read and the write give a message, and nothing is written into the next field, which
            ' still reads its old value below.
            Assert.Null(Pack("kWeaponClusterGrenade->CameraId"))
            Pack("kWeaponClusterGrenade->CameraId") = "GrenadeCam"
            Assert.False(Pack.HasVariable("kWeaponClusterGrenade->CameraId"))
            Assert.Equal({"Error: Property 'kWeaponClusterGrenade->CameraId' not found!", "Error: Property 'kWeaponClusterGrenade->CameraId' not found!"}, Answer.Shown)
        End Using
        Assert.Equal("ClusterGrenade_PayloadGraphicsResourceID", Pack("kWeaponClusterGrenade->PayloadGraphicsResourceID"))
    End Sub

    ''' <summary>
    ''' The string edits change lengths: CameraId grows from 10 to 28 characters and DischargeFX
    ''' shrinks. The reads at the end check that strings and containers later in the file still
    ''' resolve, up to the last container, FirePunch.
    ''' </summary>
    <Fact> Public Sub Variable_WritesValuesInPlaceAndStringsThroughTheStringTable()
        Dim Pack = Loaded(CopyOfStub())
        Pack("kWeaponBazooka->WormDamageRadius") = "3.75"
        Pack("kWeaponBazooka->IsAffectedByWind") = "false"
        Pack("kWeaponBazooka->LifeTime") = "4200"
        Pack("kWeaponBazooka->CameraId") = "BazookaCameraWithALongerName"
        Pack("kWeaponShotgun->DischargeFX") = "Flash"
        Assert.True(Pack.isUnsaved)
        Assert.Equal("3.75", Pack("kWeaponBazooka->WormDamageRadius"))
        Assert.Equal("false", Pack("kWeaponBazooka->IsAffectedByWind"))
        Assert.Equal("4200", Pack("kWeaponBazooka->LifeTime"))
        Assert.Equal("BazookaCameraWithALongerName", Pack("kWeaponBazooka->CameraId"))
        Assert.Equal("Flash", Pack("kWeaponShotgun->DischargeFX"))
        Assert.Equal("Shotgun_DischargeEndFX", Pack("kWeaponShotgun->DischargeEndFX"))
        Assert.Equal("Bazooka_PayloadGraphicsResourceID", Pack("kWeaponBazooka->PayloadGraphicsResourceID"))
        Assert.Equal("kWeaponClusterBomblet", Pack("kWeaponClusterGrenade->BombletWeaponName"))
        Assert.Equal("25", Pack("kWeaponShotgun->WormDamageMagnitude"))
        Assert.Equal("1.5", Pack("kWeaponFirePunch->Radius"))
    End Sub

    <Fact> Public Sub Section_IsTheXDataBanksByte7ForVariableXmlAndTree()
        Dim Pack = Loaded(CopyOfStub())
        Assert.Equal("1", Pack("O:1->Section"))
        ' The new Section must show up both in the XML, before the first reference, and as the
        ' first node of the simple tree.
        Pack("O:1->Section") = "4"
        Assert.Contains("<Section>4</Section>" & vbCrLf & "      <ContainerResources href='obj-2'/>", Pack.ToXML())
        Dim Tree As New TreeView
        Pack.ToTreeNodes(Tree.Nodes)
        Assert.Equal("Section = 4", Tree.Nodes(0).Text)
        Assert.Equal("kWeaponSkipGo", Tree.Nodes(1).Text)
    End Sub

    <Fact> Public Sub Save_KeepsTheOldFileAndWritesAnArchiveThatLoadsWithTheChanges()
        ' Save without a name writes back to the loaded file and keeps its former bytes as
        ' "WeapTwk.old". Reloading the file proves that the grown string was stored correctly.
        Dim File As String = CopyOfStub()
        Dim Pack = Loaded(File)
        Pack("kWeaponBazooka->WormDamageRadius") = "3.75"
        Pack("kWeaponBazooka->CameraId") = "BazookaCameraWithALongerName"
        Assert.True(Pack.Save())
        Assert.False(Pack.isUnsaved)
        Assert.Equal(IO.File.ReadAllBytes(Stub), IO.File.ReadAllBytes(IO.Path.ChangeExtension(File, "old")))
        Dim Again = Loaded(File)
        Assert.Equal("3.75", Again("kWeaponBazooka->WormDamageRadius"))
        Assert.Equal("BazookaCameraWithALongerName", Again("kWeaponBazooka->CameraId"))
        Assert.Equal("1.5", Again("kWeaponFirePunch->Radius"))

        Dim Other As String = IO.Path.Combine(IO.Path.GetDirectoryName(File), "Other.xom")
        ' Saving an unchanged reload under another name gives a byte-identical file.
        Assert.True(Again.Save(Other))
        Assert.Equal(IO.File.ReadAllBytes(File), IO.File.ReadAllBytes(Other))

        ' A path without a dot keeps its former file beside it, as Path.old.
        Dim NoDot As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        ' Saving NoDot a second time moves the first save to NoDot.old, which must equal File.
        Assert.True(Again.Save(NoDot))
        Assert.True(Loaded(NoDot).Save())
        Assert.Equal(IO.File.ReadAllBytes(File), IO.File.ReadAllBytes(NoDot & ".old"))
    End Sub

    <Fact> Public Sub ToXML_WritesTheDataBankItsReferencesAndTheirContainers()
        ' XML ids count objects in writing order, with each reference followed by its target. For
        ' example, obj-6 is the Bazooka's reference (container O:4) and obj-7 is its target
        ' (container O:13), so obj numbers and O:n numbers differ.
        Dim Xml As String = Loaded().ToXML()
        Assert.StartsWith("<?xml version='1.0' ?>" & vbCrLf & "<xomArchive>" & vbCrLf & "  <xomObjects>" & vbCrLf & "    <XDataBank id='obj-1'>" & vbCrLf & "      <Section>1</Section>", Xml)
        Assert.Contains("      <ContainerResources href='obj-6'/>" & vbCrLf & "      <ContainerResources href='obj-8'/>", Xml)
        Assert.Contains("    <XContainerResourceDetails id='obj-6'>" & vbCrLf & "      <Value href='obj-7'/>" & vbCrLf & "      <Name>kWeaponBazooka</Name>" & vbCrLf & "      <Flags>1</Flags>" & vbCrLf & "    </XContainerResourceDetails>" & vbCrLf & "    <PayloadWeaponPropertiesContainer id='obj-7'>", Xml)
        Assert.Contains("<CameraId>BazookaCam</CameraId>", Xml)
        Assert.Contains("<FirstPersonOffset x='0.5' y='-1.25' z='2' />", Xml)
        Assert.Contains("<MeleeWeaponPropertiesContainer id='obj-19'>", Xml)
        Assert.EndsWith("  </xomObjects>" & vbCrLf & "</xomArchive>" & vbCrLf, Xml)
    End Sub

    <Fact> Public Sub ToTreeNodes_DrawsTheSimpleAndTheComplexViewWithEditableTags()
        Dim Pack = Loaded()
        Dim Tags As New List(Of String)
        ' CheckSelection fires once for each editable node drawn, which lets the handler collect
        ' every Tag of the form "O:n->Property".
        AddHandler Pack.CheckSelection, Sub(Node As TreeNode) Tags.Add(CStr(Node.Tag))
        Dim Tree As New TreeView

        Pack.ToTreeNodes(Tree.Nodes)
        ' In the simple view, node 0 is Section and the weapons follow by name, so the Bazooka is
        ' node 3. Its hidden flag #hasCameraID# is not editable.
        Assert.Equal(10, Tree.Nodes.Count)
        Dim Bazooka As TreeNode = Tree.Nodes(3)
        Assert.Equal("kWeaponBazooka", Bazooka.Text)
        Dim Radius As TreeNode = Bazooka.Nodes.Cast(Of TreeNode)().Single(Function(Node) Node.Text = "WormDamageRadius = 2.5")
        Assert.Equal("O:13->WormDamageRadius", Radius.Tag)
        Assert.Contains("O:13->FirstPersonOffset->y", Tags)
        Assert.DoesNotContain("O:13->#hasCameraID#", Tags)

        Tags.Clear()
        ' The complex view has the bank as its single top node. Its children are Section and then
        ' the references, each drawn with Value, Name, Flags and its target container.
        Pack.ToTreeNodes(Tree.Nodes, True)
        Dim Bank As TreeNode = Tree.Nodes.Cast(Of TreeNode)().Single()
        Assert.Equal("XDataBank (obj-1)", Bank.Text)
        Dim Reference As TreeNode = Bank.Nodes(3)
        Assert.Equal("XContainerResourceDetails (obj-6)", Reference.Text)
        Assert.Equal({"Value = obj-7", "Name = kWeaponBazooka", "Flags = 1", "PayloadWeaponPropertiesContainer (obj-7)"}, Reference.Nodes.Cast(Of TreeNode)().Select(Function(Node) Node.Text))
        Assert.Contains("O:4->Flags", Tags)
        Assert.Contains("O:13->WormDamageRadius", Tags)
    End Sub

    <Fact> Public Sub ToTreeNodes_ComplexView_DrawsTheTargetsOfReferencesNumbered500AndMoreAsToXMLNumbersThem()
        ' With 251 references, reference k has XML id obj-2k and its target has obj-2k+1. The
        ' asserted nodes, 249 to 251, lie around obj-500, where the tree must keep the same
        ' numbers as the XML.
        Dim Pack = Loaded(ManyReferences(251))
        Assert.Contains("    <XContainerResourceDetails id='obj-502'>" & vbCrLf & "      <Value href='obj-503'/>", Pack.ToXML())
        Dim Tree As New TreeView
        Pack.ToTreeNodes(Tree.Nodes, True)
        Dim Bank As TreeNode = Tree.Nodes(0)
        Assert.Equal({"Value = obj-499", "Name = ", "Flags = 1", "TeamPersistDataContainer (obj-499)"}, Bank.Nodes(249).Nodes.Cast(Of TreeNode)().Select(Function(Node) Node.Text))
        Assert.Equal("XContainerResourceDetails (obj-500)", Bank.Nodes(250).Text)
        Assert.Equal({"Value = obj-501", "TeamPersistDataContainer (obj-501)"}, Bank.Nodes(250).Nodes.Cast(Of TreeNode)().Select(Function(Node) Node.Text))
        Assert.Equal("XContainerResourceDetails (obj-502)", Bank.Nodes(251).Text)
    End Sub

    <Fact> Public Sub VariableListAndTypes_DescribeTheArchiveWithoutMessages()
        Dim Pack = Loaded()
        ' The returned array keeps an unfilled slot 0, so the filtered results below skip it.
        Dim All() As String = Pack.GetVariableArray()
        Assert.Contains("O:1->Section", All)
        Assert.Contains("O:4->Flags", All)
        Assert.Contains("kWeaponFirePunch->Radius", All)
        ' The filter is given in lower case and still matches "kWeaponBazooka" and "O:4", so the
        ' names are matched case-insensitively.
        Dim Bazooka() As String = Pack.GetVariableArray("kweaponbazooka")
        Assert.All(Bazooka.Skip(1), Sub(Name) Assert.StartsWith("kWeaponBazooka->", Name))
        Assert.Contains("kWeaponBazooka->FirstPersonOffset->y", Bazooka)
        Assert.Equal({"O:4->Value", "O:4->Name", "O:4->Flags"}, Pack.GetVariableArray("o:4").Skip(1))

        Assert.Equal("XContainerResourceDetails", Pack.GetContainerType("O:4->Value"))
        Assert.Equal("Float", Pack.GetVariableType("kWeaponBazooka->WormDamageRadius"))
        Assert.Equal("Boolean", Pack.GetVariableType("kWeaponBazooka->IsAffectedByWind"))
        Assert.Equal("Integer", Pack.GetVariableType("kWeaponBazooka->LifeTime"))
        Assert.Equal("Byte", Pack.GetVariableType("kWeaponBazooka->RumbleLight"))
        Assert.Equal("String", Pack.GetVariableType("kWeaponBazooka->CameraId"))
        Assert.Equal("VarNum", Pack.GetVariableType("O:4->Value"))
        ' HasVariable answers False for an unknown property or container without showing any
        ' message, unlike the indexer.
        Using Answer As New MsgBoxAnswer
            Assert.True(Pack.HasVariable("kWeaponBazooka->NumBomblets"))
            Assert.False(Pack.HasVariable("kWeaponShotgun->NumBomblets"))
            Assert.False(Pack.HasVariable("kWeaponNone->NumBomblets"))
            Assert.Empty(Answer.Shown)
        End Using
    End Sub
End Class
