''' <summary>
''' Describes one kind of container found in a package and how its bytes are read. It keeps a keyed,
''' ordered list of field descriptors, optional action names, and the indexes of the parent
''' package's containers of this kind. The constructor takes the owning package, numbers the kind
''' from the package's count, and calls IdentifyContainer. IdentifyContainer picks a field set by
''' the container name; for derived weapon kinds it adds its own fields first and then calls itself
''' with the base kind's name, so base fields follow. AddByteIdent splits multi-value fields into
''' child entries, and the default Container property reads through the parent's list using indexes
''' recorded by AddContainer.
''' </summary>
Friend Class clsW3DContainerType
    ''' <summary>
    ''' One-based number taken from the parent's type count at construction; stays 0 when the
    ''' constructor gets no parent.
    ''' </summary>
    Public ID As Integer
    ''' <summary>
    ''' Matched against the Case labels in IdentifyContainer. Those labels are at most 31
    ''' characters, the same length CutName produces, so long names must already be cut to match.
    ''' </summary>
    Public Name As String

    Public ContainerNumSpec As Integer

    Private Parent As clsW3DPackage ';class must only be instaciated by clsW3DPackage.AddContainerType to ensure safe parents

    ''' <summary>
    ''' Holds the field descriptors keyed by their name, in the order they were added. A Visual
    ''' Basic Collection key may occur only once, so a repeated name raises an error on Add,
    ''' including across a derived-to-base chain.
    ''' </summary>
    Public IdentBytes As New Collection

    ''' <summary>
    ''' Index 0 is a placeholder that AddAction never fills, so real action names start at index 1.
    ''' </summary>
    Public Actions(0) As String

    ''' <summary>
    ''' Maps a one-based position among this type's containers to an index into the parent's
    ''' container list, then returns that container. Valid ContNum values run from 1 to
    ''' ContainerNum, because slot 0 of aContainer is never set by AddContainer.
    ''' </summary>
    Default Public ReadOnly Property Container(ByVal ContNum As Integer) As clsW3DContainer
        Get
            Return Parent.Container.Item(aContainer(ContNum))
        End Get
    End Property
    'This number specifies how many containers are to be found of this type in the resource they address.
    'Length of container array; should be set equal to containernumspec
    Private aContainer(0) As Integer 'covers indexes of parent.container
    ''' <summary>
    ''' Slot 0 of aContainer is unused, so UBound equals the number of AddContainer calls. It is 0
    ''' before the first call and 3 after three calls.
    ''' </summary>
    Public ReadOnly Property ContainerNum() As Integer
        Get
            Return UBound(aContainer)
        End Get
    End Property

    ''' <summary>
    ''' Display name: for a resource kind it drops the leading X and everything from
    ''' "ResourceDetails" on, then appends "Resources". For example, "XColorResourceDetails" gives
    ''' Idx 7, Mid(Name, 2, 5) = "Color", and the result is "ColorResources". Non-resource names
    ''' come back unchanged.
    ''' </summary>
    Public ReadOnly Property Name2() As String
        Get

            ' Computed before the branch, but used only when isResource holds, which guarantees
            ' Idx is at least 2. That keeps the length passed to Mid at zero or more.
            Dim Idx As Integer = InStr(Name, "ResourceDetails")

            If Me.isResource Then
                ' For the bare name "XResourceDetails", Idx is 2, the length is 0, and the result
                ' is just "Resources".
                Return Mid(Name, 2, Idx - 2) & "Resources"
            Else
                Return Name
            End If

        End Get
    End Property
    ''' <summary>
    ''' True only when the name starts with "X" and "ResourceDetails" appears after the first
    ''' character. "XResourceDetails" qualifies; "XContainer" and "XDataBank" do not.
    ''' </summary>
    Public ReadOnly Property isResource() As Boolean
        Get
            Return Mid(Name, 1, 1) = "X" And InStr(Name, "ResourceDetails") > 1
        End Get
    End Property
    ''' <summary>
    ''' Cuts the name to its first 31 characters. For example,
    ''' "JumpingPayloadWeaponPropertiesContainer" (39 characters) becomes
    ''' "JumpingPayloadWeaponPropertiesC", which is the form matched by the Case labels.
    ''' </summary>
    Public ReadOnly Property CutName() As String
        Get
            If Len(Name) > 31 Then
                Return Mid(Name, 1, 31)
            Else
                Return Name
            End If
        End Get
    End Property
    ''' <summary>
    ''' Backing store for FullName; it stays empty until the first non-empty assignment.
    ''' </summary>
    Private aFullname As String
    ''' <summary>
    ''' Gives the complete container name when the matched Case label is a 31-character cut form,
    ''' and otherwise falls back to Name.
    ''' </summary>
    Public Property FullName() As String
        Get
            If aFullname <> "" Then
                Return aFullname
            Else
                Return Name
            End If
        End Get
        Set(ByVal value As String)
            ' Set once: after a non-empty value is stored, later assignments are ignored. In a
            ' derived-to-base chain, this keeps the most derived full name, which is assigned
            ' first.
            If aFullname = "" Then
                aFullname = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Without a parent the constructor returns at once, leaving ID 0, Name unset and no field
    ''' descriptors. Otherwise it numbers the type, stores the name and builds the descriptors.
    ''' </summary>
    Public Sub New(ByVal newName As String, ByRef newParent As clsW3DPackage)
        If newParent Is Nothing Then Exit Sub

        Parent = newParent
        ' With four types already in the parent's ContainerType list, this type gets ID 5.
        ID = Parent.ContainerType.Count + 1

        Name = newName

        ' No argument is passed, so IdentifyContainer uses Name. This call must come after Name
        ' and Parent are set, because AddByteIdent may need Parent for fixed-size positions.
        IdentifyContainer()
    End Sub

    ''' <summary>
    ''' Appends one parent container index, growing the array by one each time. The first call fills
    ''' slot 1, leaving slot 0 unused.
    ''' </summary>
    Public Sub AddContainer(ByVal ContID As Integer)
        Dim Idx As Integer = UBound(aContainer) + 1
        ReDim Preserve aContainer(Idx)

        aContainer(Idx) = ContID
    End Sub

    ''' <summary>
    ''' Adds a descriptor and returns the collection count afterwards. For a multi-value field this
    ''' count includes its child entries, so it is the index of the last child, not of the parent
    ''' entry.
    ''' </summary>
    Friend Function AddByteIdent(ByVal Name As String, ByVal Position As Integer, ByVal Type As ByteIdentType, Optional ByVal isFixed As Boolean = False, Optional ByVal ValueNum As Integer = 1, Optional ByVal ValueNames() As String = Nothing, Optional ByVal Requirement As String = "") As Integer
        ' Gives an array to store when none is passed. When ValueNum is above 1, the caller must
        ' pass at least ValueNum names, because each child name is read from ValueNames(cnt).
        If ValueNames Is Nothing Then ReDim ValueNames(0)

        Dim newIdent As aByteIdent
        newIdent.Name = Name
        newIdent.Position = Position
        newIdent.Type = Type
        newIdent.isFixed = isFixed
        newIdent.ValueNum = ValueNum
        newIdent.ValueNames = ValueNames
        newIdent.Requirement = Requirement

        ' The whole entry, including ValueNum and ValueNames, is stored under its name before any
        ' child entries. The parent entry therefore comes right before its children in the
        ' collection order.
        IdentBytes.Add(newIdent, Name)

        'If newIdent doesn't specify >1 composite value Byte array
        If InStr(Name, "->") = 0 And ValueNum > 1 Then
            Dim cnt As Integer
            Dim Pos As Integer
            ' For example, "FirstPersonOffset" with ValueNum 3 adds three children named
            ' "FirstPersonOffset->" plus CoordNames(0), (1) and (2). That is four entries in
            ' total, and the return value rises by 4.
            For cnt = 0 To ValueNum - 1
                If isFixed Then
                    ' Fixed layout steps each child by the type's size from the parent. If that
                    ' size were 4 and Position 1, the children would sit at 1, 5 and 9. Every call
                    ' in IdentifyContainer leaves isFixed False, so this branch is not taken from
                    ' there.
                    Pos = Position + Parent.getIdentTypeSize(Type, 0) * cnt
                Else
                    ' Non-fixed layout: only the first child takes the given Position, and each
                    ' later child gets 1.
                    If cnt = 0 Then
                        Pos = Position
                    Else
                        Pos = 1
                    End If
                End If

                ' Child names contain "->", so the check above stops these calls from expanding
                ' again, even though ValueNum is passed on unchanged.
                AddByteIdent(Name & "->" & ValueNames(cnt), Pos, Type, isFixed, ValueNum, Nothing)
            Next
        End If

        Return IdentBytes.Count
    End Function

    ''' <summary>
    ''' Appends an action name and returns its index, which is 1 for the first action because slot 0
    ''' is a placeholder.
    ''' </summary>
    Friend Function AddAction(ByVal ActionName As String) As Integer
        Dim Idx As Integer = UBound(Actions) + 1
        ReDim Preserve Actions(Idx)

        Actions(Idx) = ActionName

        Return Idx
    End Function

    ''' <summary>
    ''' Fills IdentBytes for the given kind name, or for Name when none is given. It returns False
    ''' only for an unrecognised name. Recursive calls made for base kinds ignore their result, so a
    ''' derived kind reports True.
    ''' </summary>
    Friend Function IdentifyContainer(Optional ByVal aName As String = "") As Boolean
        IdentifyContainer = True

        ' An empty argument means the outermost call from the constructor. Inner recursive calls
        ' always pass an explicit base-kind label.
        If aName = "" Then aName = Name

        'IdentBytes specify how to identify the bytes immediately following this identified (2 wide) byte in the file.
        '*Sort* ie have the most specific container names first in the case statement - different versions of containers with same start (legswp1 and legswp2)
        'DON'T SORT INTEGERS SUCH AS VERSION NUMBER

        Select Case aName
            ' Base weapon fields. They are reached directly for that name or, last of all, through
            ' the Payload, Gun and Melee cases, so they always follow the derived fields in the
            ' collection.
            Case "BaseWeaponContainer"
                AddByteIdent("DisplayName", 1, ByteIdentType.bString)
                AddByteIdent("AnimDraw", 1, ByteIdentType.bString)
                AddByteIdent("AnimAim", 1, ByteIdentType.bString)
                AddByteIdent("AnimFire", 1, ByteIdentType.bString)
                AddByteIdent("AnimHolding", 1, ByteIdentType.bString)
                AddByteIdent("AnimEndFire", 1, ByteIdentType.bString)
                AddByteIdent("WeaponGraphicsResourceID", 1, ByteIdentType.bString)
                AddByteIdent("WeaponType", 1, ByteIdentType.bInteger)
                AddByteIdent("DefaultPreference", 1, ByteIdentType.bInteger)
                AddByteIdent("CurrentPreference", 1, ByteIdentType.bInteger)
                AddByteIdent("LaunchDelay", 1, ByteIdentType.bInteger)
                AddByteIdent("PostLaunchDelay", 1, ByteIdentType.bInteger)
                ' Three-value float field, expanded into one child per entry of CoordNames.
                AddByteIdent("FirstPersonOffset", 1, ByteIdentType.bFloat, , 3, CoordNames)
                AddByteIdent("FirstPersonScale", 1, ByteIdentType.bFloat, , 3, CoordNames)
                AddByteIdent("FirstPersonFiringParticleEffect", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonDrawAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonWindUpAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonFireAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonWindDownAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonReloadAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonHideAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonIdleAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonHandDrawAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonHandWindUpAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonHandFireAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonHandWindDownAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonHandReloadAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonHandHideAnim", 1, ByteIdentType.bString)
                AddByteIdent("FirstPersonHandIdleAnim", 1, ByteIdentType.bString)
                AddByteIdent("DisplayInFirstPerson", 1, ByteIdentType.bBoolean)
                AddByteIdent("CanBeFiredWhenWormMoving", 1, ByteIdentType.bBoolean)
                AddByteIdent("RumbleLight", 1, ByteIdentType.bByte)
                AddByteIdent("RumbleHeavy", 1, ByteIdentType.bByte)

            ' The label is the 31-character cut form of the name, as produced by CutName. FullName
            ' records the complete name so it can still be shown.
            Case "PayloadWeaponPropertiesContaine"
                FullName = "PayloadWeaponPropertiesContainer"

                'PayloadWeaponPropertiesContainer Inherits BaseWeaponContainer

                AddByteIdent("IsAimedWeapon", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsPoweredWeapon", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsTargetingWeapon", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsBomberWeapon", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsDirectionalWeapon", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsHoming", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsLowGravity", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsLaunchedFromWorm", 1, ByteIdentType.bBoolean)
                AddByteIdent("HasAdjustableFuse", 1, ByteIdentType.bBoolean)
                AddByteIdent("HasAdjustableBounce", 1, ByteIdentType.bBoolean)
                AddByteIdent("HasAdjustableHerd", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsAffectedByGravity", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsAffectedByWind", 1, ByteIdentType.bBoolean)
                AddByteIdent("ColliderFlags", 1, ByteIdentType.bInteger)

                ' This boolean entry comes first and its name is given as the Requirement of
                ' CameraId below, linking the two entries.
                AddByteIdent("#hasCameraID#", 1, ByteIdentType.bBoolean)
                AddByteIdent("CameraId", 1, ByteIdentType.bString, , , , "#hasCameraID#")

                AddByteIdent("PayloadGraphicsResourceID", 1, ByteIdentType.bString)
                AddByteIdent("Scale", 1, ByteIdentType.bFloat)
                AddByteIdent("Radius", 1, ByteIdentType.bFloat)
                AddByteIdent("AnimTravel", 1, ByteIdentType.bString)
                AddByteIdent("AnimSmallJump", 1, ByteIdentType.bString)
                AddByteIdent("AnimBigJump", 1, ByteIdentType.bString)
                AddByteIdent("AnimArm", 1, ByteIdentType.bString)
                AddByteIdent("AnimSplashdown", 1, ByteIdentType.bString)
                AddByteIdent("AnimSink", 1, ByteIdentType.bString)
                AddByteIdent("DirectionBlend", 1, ByteIdentType.bFloat)
                AddByteIdent("BasePower", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxPower", 1, ByteIdentType.bFloat)
                AddByteIdent("MinTerminalVelocity", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxTerminalVelocity", 1, ByteIdentType.bFloat)
                AddByteIdent("LogicalLaunchZOffset", 1, ByteIdentType.bFloat)
                AddByteIdent("OrientationOption", 1, ByteIdentType.bInteger)
                AddByteIdent("SpinSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("InterPayloadDelay", 1, ByteIdentType.bInteger)
                AddByteIdent("DetonatesOnLandImpact", 1, ByteIdentType.bBoolean)
                AddByteIdent("DetonatesOnExpiry", 1, ByteIdentType.bBoolean)
                AddByteIdent("DetonatesOnObjectImpact", 1, ByteIdentType.bBoolean)
                AddByteIdent("DetonatesOnWormImpact", 1, ByteIdentType.bBoolean)
                AddByteIdent("DetonatesAtRest", 1, ByteIdentType.bBoolean)
                AddByteIdent("DetonatesOnFirePress", 1, ByteIdentType.bBoolean)
                AddByteIdent("DetonatesWhenCantJump", 1, ByteIdentType.bBoolean)
                AddByteIdent("WormDamageMagnitude", 1, ByteIdentType.bFloat)
                AddByteIdent("ImpulseMagnitude", 1, ByteIdentType.bFloat)
                AddByteIdent("WormDamageRadius", 1, ByteIdentType.bFloat)
                AddByteIdent("LandDamageRadius", 1, ByteIdentType.bFloat)
                AddByteIdent("ImpulseRadius", 1, ByteIdentType.bFloat)
                AddByteIdent("ImpulseOffset", 1, ByteIdentType.bFloat)
                AddByteIdent("Mass", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxPowerUp", 1, ByteIdentType.bInteger)
                AddByteIdent("TangentialMinBounceDamping", 1, ByteIdentType.bFloat)
                AddByteIdent("ParallelMinBounceDamping", 1, ByteIdentType.bFloat)
                AddByteIdent("TangentialMaxBounceDamping", 1, ByteIdentType.bFloat)
                AddByteIdent("ParallelMaxBounceDamping", 1, ByteIdentType.bFloat)
                AddByteIdent("SkimsOnWater", 1, ByteIdentType.bBoolean)
                AddByteIdent("MinSpeedForSkim", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxAngleForSkim", 1, ByteIdentType.bFloat)
                AddByteIdent("SkimDamping", 1, ByteIdentType.bFloat, , 3, CoordNames)
                AddByteIdent("SinkDepth", 1, ByteIdentType.bFloat)
                AddByteIdent("NumBomblets", 1, ByteIdentType.bInteger)
                AddByteIdent("BombletMaxConeAngle", 1, ByteIdentType.bFloat)
                AddByteIdent("BombletMaxSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("BombletMinSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("BombletWeaponName", 1, ByteIdentType.bString)
                AddByteIdent("FxLocator", 1, ByteIdentType.bString)
                AddByteIdent("ArielFx", 1, ByteIdentType.bString)
                AddByteIdent("DetonationFx", 1, ByteIdentType.bString)
                AddByteIdent("DetonationSfx", 1, ByteIdentType.bString)
                AddByteIdent("ExpiryFx", 1, ByteIdentType.bString)
                AddByteIdent("SplashFx", 1, ByteIdentType.bString)
                AddByteIdent("SplishFx", 1, ByteIdentType.bString)
                AddByteIdent("SinkingFx", 1, ByteIdentType.bString)
                AddByteIdent("BounceFx", 1, ByteIdentType.bString)
                AddByteIdent("StopFxAtRest", 1, ByteIdentType.bBoolean)
                AddByteIdent("BounceSfx", 1, ByteIdentType.bString)
                AddByteIdent("PreDetonationSfx", 1, ByteIdentType.bString)
                AddByteIdent("ArmSfx1Shot", 1, ByteIdentType.bString)
                AddByteIdent("ArmSfxLoop", 1, ByteIdentType.bString)
                AddByteIdent("LaunchSfx", 1, ByteIdentType.bString)
                AddByteIdent("LoopSfx", 1, ByteIdentType.bString)
                AddByteIdent("BigJumpSfx", 1, ByteIdentType.bString)
                AddByteIdent("WalkSfx", 1, ByteIdentType.bString)
                AddByteIdent("TrailBitmap", 1, ByteIdentType.bString)
                AddByteIdent("TrailLocator1", 1, ByteIdentType.bString)
                AddByteIdent("TrailLocator2", 1, ByteIdentType.bString)
                AddByteIdent("TrailLength", 1, ByteIdentType.bInteger)
                AddByteIdent("AttachedMesh", 1, ByteIdentType.bString)
                AddByteIdent("AttachedMeshScale", 1, ByteIdentType.bFloat)
                AddByteIdent("StartsArmed", 1, ByteIdentType.bBoolean)
                AddByteIdent("RetreatTimeOverride", 1, ByteIdentType.bInteger)
                AddByteIdent("ArmingCourtesyTime", 1, ByteIdentType.bInteger)
                AddByteIdent("PreDetonationTime", 1, ByteIdentType.bInteger)
                AddByteIdent("ArmingRadius", 1, ByteIdentType.bFloat)
                AddByteIdent("LifeTime", 1, ByteIdentType.bInteger)
                AddByteIdent("IsFuseDisplayed", 1, ByteIdentType.bBoolean)

                ' Adds the base fields after the payload fields. None of these names repeats a
                ' base name, which the keyed collection requires.
                IdentifyContainer("BaseWeaponContainer")
            ' The chain for this kind is Jumping, then Payload, then Base, in that order of
            ' insertion. FullName keeps "JumpingPayloadWeaponPropertiesContainer", because the
            ' set-once rule ignores the Payload case's later assignment.
            Case "JumpingPayloadWeaponPropertiesC"
                FullName = "JumpingPayloadWeaponPropertiesContainer"
                AddByteIdent("SmallJumpHorizontalSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("SmallJumpMinVerticalSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("SmallJumpMaxVerticalSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("BigJumpHorizontalSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("BigJumpMinVerticalSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("BigJumpMaxVerticalSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxDrop", 1, ByteIdentType.bFloat)
                AddByteIdent("ReturnProbability", 1, ByteIdentType.bFloat)
                AddByteIdent("MinTimeForSafeJump", 1, ByteIdentType.bInteger)

                IdentifyContainer("PayloadWeaponPropertiesContaine")
            Case "HomingPayloadWeaponPropertiesCo"
                FullName = "HomingPayloadWeaponPropertiesContainer"
                AddByteIdent("OrientationProportion", 1, ByteIdentType.bFloat)
                AddByteIdent("Stage1Duration", 1, ByteIdentType.bInteger)
                AddByteIdent("Stage2Duration", 1, ByteIdentType.bInteger)
                AddByteIdent("Stage3Duration", 1, ByteIdentType.bInteger)
                AddByteIdent("MaxHomingSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("HomingAcceleration", 1, ByteIdentType.bFloat)
                AddByteIdent("AvoidsLand", 1, ByteIdentType.bBoolean)
                AddByteIdent("VerticalLandAvoidanceDistance", 1, ByteIdentType.bFloat)
                AddByteIdent("ForwardLandAvoidanceDistance", 1, ByteIdentType.bFloat)
                AddByteIdent("VerticalLandAvoidanceForce", 1, ByteIdentType.bFloat)
                AddByteIdent("ForwardLandAvoidanceForce", 1, ByteIdentType.bFloat)

                IdentifyContainer("PayloadWeaponPropertiesContaine")
            ' This is the longest chain: Flying adds its own fields, then Jumping, Payload and
            ' Base fields follow. FullName stays "FlyingPayloadWeaponPropertiesContainer", because
            ' each later assignment in the chain is ignored.
            Case "FlyingPayloadWeaponPropertiesCo"
                FullName = "FlyingPayloadWeaponPropertiesContainer"
                AddByteIdent("MaxPitchSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("PitchAcceleration", 1, ByteIdentType.bFloat)
                AddByteIdent("Inertia", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxYawSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("YawAcceleration", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxRollSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("RollAcceleration", 1, ByteIdentType.bFloat)
                AddByteIdent("FlyingSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxWorldYawSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("BlendTowardsHorizontal", 1, ByteIdentType.bFloat)
                AddByteIdent("BlendTowardsVertical", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxAutoRollSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("AutoRollAcceleration", 1, ByteIdentType.bFloat)
                AddByteIdent("AutoRollDelay", 1, ByteIdentType.bInteger)
                AddByteIdent("YawAnimSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("RollAnimSpeed", 1, ByteIdentType.bFloat)
                AddByteIdent("AnimYaw", 1, ByteIdentType.bString)
                AddByteIdent("AnimRoll", 1, ByteIdentType.bString)
                AddByteIdent("FlyingGraphicsResourceID", 1, ByteIdentType.bString)
                AddByteIdent("FlyingLaunchSfx", 1, ByteIdentType.bString)
                AddByteIdent("FlyingLoopSfx", 1, ByteIdentType.bString)
                AddByteIdent("AnimFly", 1, ByteIdentType.bString)
                AddByteIdent("AnimFall", 1, ByteIdentType.bString)

                IdentifyContainer("JumpingPayloadWeaponPropertiesC")
            ' The name is 28 characters, so it fits within 31 and needs no cut label or FullName.
            ' The same holds for the melee name, which is 30 characters.
            Case "GunWeaponPropertiesContainer"
                AddByteIdent("IsAimedWeapon", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsAffectedByGravity", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsAffectedByWind", 1, ByteIdentType.bBoolean)
                AddByteIdent("bCanDamageLand", 1, ByteIdentType.bBoolean)
                AddByteIdent("bCanMoveBetweenShots", 1, ByteIdentType.bBoolean)
                AddByteIdent("ImpulseIsNormal", 1, ByteIdentType.bBoolean)
                AddByteIdent("DamageIsPercentage", 1, ByteIdentType.bBoolean)
                AddByteIdent("LaserEffect", 1, ByteIdentType.bBoolean)
                AddByteIdent("RetreatTimeOverride", 1, ByteIdentType.bInteger)
                AddByteIdent("NumberOfBullets", 1, ByteIdentType.bInteger)
                AddByteIdent("DischargeTime", 1, ByteIdentType.bInteger)
                AddByteIdent("Range", 1, ByteIdentType.bInteger)
                AddByteIdent("WaitForSoundDelay", 1, ByteIdentType.bInteger)
                AddByteIdent("Accuracy", 1, ByteIdentType.bFloat)
                AddByteIdent("WormDamageMagnitude", 1, ByteIdentType.bFloat)
                AddByteIdent("WormPoisonMagnitude", 1, ByteIdentType.bFloat)
                AddByteIdent("LandDamageMagnitude", 1, ByteIdentType.bFloat)
                AddByteIdent("ImpulseMagnitude", 1, ByteIdentType.bFloat)
                AddByteIdent("BulletRadius", 1, ByteIdentType.bFloat)
                AddByteIdent("MinAimAngle", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxAimAngle", 1, ByteIdentType.bFloat)
                AddByteIdent("WormDamageRadius", 1, ByteIdentType.bFloat)
                AddByteIdent("LandDamageRadius", 1, ByteIdentType.bFloat)
                AddByteIdent("ImpulseRadius", 1, ByteIdentType.bFloat)
                AddByteIdent("LogicalLaunchYOffset", 1, ByteIdentType.bFloat)
                AddByteIdent("DischargeFX", 1, ByteIdentType.bString)
                AddByteIdent("DischargeEndFX", 1, ByteIdentType.bString)
                AddByteIdent("SecondaryDischargeFX", 1, ByteIdentType.bString)
                AddByteIdent("SecondaryDischargeFXLocator", 1, ByteIdentType.bString)
                AddByteIdent("DischargeSoundFX", 1, ByteIdentType.bString)
                AddByteIdent("DischargeEndSoundFX", 1, ByteIdentType.bString)
                AddByteIdent("WormCollisionFX", 1, ByteIdentType.bString)
                AddByteIdent("LandCollisionFX", 1, ByteIdentType.bString)
                AddByteIdent("WaterCollisionFX", 1, ByteIdentType.bString)
                AddByteIdent("LogicalPositionOffset", 1, ByteIdentType.bFloat, , 3, CoordNames)
                AddByteIdent("ImpulseDirection", 1, ByteIdentType.bFloat, , 3, CoordNames)
                AddByteIdent("DischargeFXZOffset", 1, ByteIdentType.bInteger)
                AddByteIdent("KickSize", 1, ByteIdentType.bInteger)
                AddByteIdent("KickFrequency", 1, ByteIdentType.bInteger)

                ' Gun fields are followed by base fields. Names such as IsAimedWeapon are unique
                ' within this chain, even though the Payload case also uses them in its own chain.
                IdentifyContainer("BaseWeaponContainer")
            Case "MeleeWeaponPropertiesContainer"
                AddByteIdent("IsAimedWeapon", 1, ByteIdentType.bBoolean)
                AddByteIdent("DamageIsPercentage", 1, ByteIdentType.bBoolean)
                AddByteIdent("WormIsWeapon", 1, ByteIdentType.bBoolean)
                AddByteIdent("RetreatTimeOverride", 1, ByteIdentType.bInteger)
                AddByteIdent("Radius", 1, ByteIdentType.bFloat)
                AddByteIdent("MinAimAngle", 1, ByteIdentType.bFloat)
                AddByteIdent("MaxAimAngle", 1, ByteIdentType.bFloat)
                AddByteIdent("DischargeFX", 1, ByteIdentType.bString)
                AddByteIdent("DischargeSoundFX", 1, ByteIdentType.bString)
                AddByteIdent("WormCollisionFX", 1, ByteIdentType.bString)
                AddByteIdent("LandCollisionFX", 1, ByteIdentType.bString)
                AddByteIdent("LogicalPositionOffset", 1, ByteIdentType.bFloat, , 3, CoordNames)
                AddByteIdent("ImpulseDirection", 1, ByteIdentType.bFloat, , 3, CoordNames)
                AddByteIdent("LogicalLaunchYOffset", 1, ByteIdentType.bFloat)
                AddByteIdent("WormDamageMagnitude", 1, ByteIdentType.bFloat)
                AddByteIdent("LandDamageMagnitude", 1, ByteIdentType.bFloat)
                AddByteIdent("ImpulseMagnitude", 1, ByteIdentType.bFloat)
                AddByteIdent("WormDamageRadius", 1, ByteIdentType.bFloat)
                AddByteIdent("LandDamageRadius", 1, ByteIdentType.bFloat)
                AddByteIdent("ImpulseRadius", 1, ByteIdentType.bFloat)

                IdentifyContainer("BaseWeaponContainer")
            ' Unlike most entries, LevelNumber and AIPathNodeCollisionStep carry Position values
            ' other than 1. Brief, Image and Lock use bNone.
            Case "LevelDetails"
                AddByteIdent("LevelName", 1, ByteIdentType.bString)
                AddByteIdent("ScriptName", 1, ByteIdentType.bString)
                AddByteIdent("Theme", 1, ByteIdentType.bString)
                AddByteIdent("CustomTheme", 1, ByteIdentType.bString)
                AddByteIdent("LandFile", 1, ByteIdentType.bString)
                AddByteIdent("TimeOfDay", 1, ByteIdentType.bString)
                AddByteIdent("Particles", 1, ByteIdentType.bString)
                AddByteIdent("LevelType", 1, ByteIdentType.bByte)
                AddByteIdent("Brief", 1, ByteIdentType.bNone)
                AddByteIdent("Image", 1, ByteIdentType.bNone)
                AddByteIdent("LevelNumber", 6, ByteIdentType.bByte)
                AddByteIdent("Lock", 1, ByteIdentType.bNone)
                AddByteIdent("AIPathNodeStartYOffset", 1, ByteIdentType.bByte)
                AddByteIdent("AIPathNodeCollisionStep", 8, ByteIdentType.bFloat)
            Case "TeamPersistDataContainer"
                AddByteIdent("RoundsWon", 1, ByteIdentType.bVarNum)
            ' The colour value expands into one child per entry of ColorNames, four in all. Name
            ' and Flags follow it; this Value, Name, Flags pattern repeats for each X resource
            ' kind.
            Case "XColorResourceDetails"
                AddByteIdent("Value", 1, ByteIdentType.bByte, , 4, ColorNames)
                AddByteIdent("Name", 1, ByteIdentType.bString)
                AddByteIdent("Flags", 1, ByteIdentType.bByte)
            Case "XContainerResourceDetails"
                ' ValueNum keeps its default of 1 here, so HRefNames is stored with the entry but
                ' produces no child entries.
                AddByteIdent("Value", 1, ByteIdentType.bVarNum, , , HRefNames)
                AddByteIdent("Name", 1, ByteIdentType.bString)
                AddByteIdent("Flags", 1, ByteIdentType.bByte)
                ' This is the only case in IdentifyContainer that registers an action, which lands
                ' at index 1.
                AddAction("SetContainerName")
            Case "XFloatResourceDetails"
                AddByteIdent("Value", 1, ByteIdentType.bFloat)
                AddByteIdent("Name", 1, ByteIdentType.bString)
                AddByteIdent("Flags", 1, ByteIdentType.bByte)
            Case "XIntResourceDetails"
                AddByteIdent("Value", 1, ByteIdentType.bInteger)
                AddByteIdent("Name", 1, ByteIdentType.bString)
                AddByteIdent("Flags", 1, ByteIdentType.bByte)
            Case "XStringResourceDetails"
                AddByteIdent("Value", 1, ByteIdentType.bString)
                AddByteIdent("Name", 1, ByteIdentType.bString)
                AddByteIdent("Flags", 1, ByteIdentType.bByte)
            Case "XUintResourceDetails"
                AddByteIdent("Value", 1, ByteIdentType.bUInteger)
                AddByteIdent("Name", 1, ByteIdentType.bString)
                AddByteIdent("Flags", 1, ByteIdentType.bByte)
            Case "XVectorResourceDetails"
                AddByteIdent("Value", 1, ByteIdentType.bFloat, , 3, CoordNames)
                AddByteIdent("Name", 1, ByteIdentType.bString)
                AddByteIdent("Flags", 1, ByteIdentType.bByte)
            Case "LockedContainer"
                AddByteIdent("Locked", 1, ByteIdentType.bBoolean)
                AddByteIdent("LockedTitle", 1, ByteIdentType.bString)
                AddByteIdent("LockedIcon", 1, ByteIdentType.bByte)
            Case "StoredTeamData"
                ' These names are the strings "1" to "6", so the expansion below yields Worms->1
                ' through Worms->6. Every child gets position 1, because Position is already 1 and
                ' later children get 1 anyway.
                Dim lWorms() As String = {"1", "2", "3", "4", "5", "6"}

                AddByteIdent("TeamName", 1, ByteIdentType.bString)
                AddByteIdent("Worms", 1, ByteIdentType.bString, , lWorms.Length, lWorms)
                ' With ValueNum 1 there is no expansion; HRefNames is only stored with the entry.
                AddByteIdent("Campaign", 1, ByteIdentType.bString, , 1, HRefNames)
                AddByteIdent("TutorialsDone", 1, ByteIdentType.bInteger)
                AddByteIdent("Skill", 1, ByteIdentType.bInteger)
                AddByteIdent("Grave", 1, ByteIdentType.bInteger)
                AddByteIdent("SWeapon", 1, ByteIdentType.bInteger)
                AddByteIdent("Flag", 1, ByteIdentType.bInteger)
                AddByteIdent("Speech", 1, ByteIdentType.bString)
                AddByteIdent("InGame", 1, ByteIdentType.bBoolean)
                AddByteIdent("IsLocal", 1, ByteIdentType.bBoolean)
            Case "CampaignData"
                AddByteIdent("Medal", 1, ByteIdentType.bInteger)
                AddByteIdent("Retries", 1, ByteIdentType.bInteger)
            Case "DetailEntityStore"
                AddByteIdent("Test1", 1, ByteIdentType.bString)
                AddByteIdent("Test2", 1, ByteIdentType.bString)
                AddByteIdent("Test3", 1, ByteIdentType.bString)
                AddByteIdent("Test4", 1, ByteIdentType.bString)
            Case "XDataBank"
                AddByteIdent("Section", 1, ByteIdentType.bByte)
            Case "XContainer", "XResourceDetails"
                'Do nothing, containers identified in xpackage
            Case Else
                ' Unknown kinds get one placeholder entry with ValueNum 0, which skips expansion.
                ' The False result lets callers detect the unrecognised name.
                AddByteIdent("UNKNOWN", 1, ByteIdentType.bNone, , 0)

                IdentifyContainer = False
        End Select

    End Function


End Class
