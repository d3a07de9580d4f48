Module modW3DOptions
    'Platform: All, VB2005 or later
    'Purpose: Adds Options to the Options Panel
    Friend Sub AddOption(ByVal VarName As String, ByRef ControlNum As Integer)
        Dim i As Integer = InStr(VarName, WPack.Seperator) + Len(WPack.Seperator)
        Dim aName As String = Mid(VarName, i)
        Select Case aName
            Case "HasAdjustableFuse"
                AddOption2(VarName, ControlNum, "Has adjustable Fuse")
            Case "HasAdjustableBounce"
                AddOption2(VarName, ControlNum, "Has adjustable Bounce")
            Case "HasAdjustableHerd"
                AddOption2(VarName, ControlNum, "Has adjustable Herd")
            Case "IsAffectedByGravity"
                AddOption2(VarName, ControlNum, "Is affected by Gravity")
            Case "IsAffectedByWind"
                AddOption2(VarName, ControlNum, "Is affected by Wind")
            Case "DetonatesOnLandImpact"
                AddOption2(VarName, ControlNum, "Detonates on Land Impact")
            Case "DetonatesOnExpiry"
                AddOption2(VarName, ControlNum, "Detonates on Expiry")
            Case "DetonatesOnObjectImpact"
                AddOption2(VarName, ControlNum, "Detonates on Object Impact")
            Case "DetonatesOnWormImpact"
                AddOption2(VarName, ControlNum, "Detonates on Worm Impact")
            Case "DetonatesAtRest"
                AddOption2(VarName, ControlNum, "Detonates on Rest")
            Case "DetonatesOnFirePress"
                AddOption2(VarName, ControlNum, "Detonates on Fire Press")
            Case "DetonatesWhenCantJump"
                AddOption2(VarName, ControlNum, "Detonates when it can't Jump")
            Case "WormDamageMagnitude"
                AddOption2(VarName, ControlNum, "Worm Damage Magnitude")
            Case "WormDamageRadius"
                AddOption2(VarName, ControlNum, "Worm Damage Radius")
            Case "WormPoisonMagnitude"
                AddOption2(VarName, ControlNum, "Worm Poison Magnitude")
            Case "ImpulseMagnitude"
                AddOption2(VarName, ControlNum, "Impulse Magnitude")
            Case "ImpulseRadius"
                AddOption2(VarName, ControlNum, "Impulse Radius")
            Case "LandDamageRadius"
                AddOption2(VarName, ControlNum, "Land Damage Radius")
            Case "LandDamageMagnitude"
                AddOption2(VarName, ControlNum, "Land Damage Magnitude")
            Case "NumBomblets"
                AddOption2(VarName, ControlNum, "Number of Bomblets")
            Case "BombletMaxConeAngle"
                AddOption2(VarName, ControlNum, "Bomblet max cone Angle")
            Case "BombletMaxSpeed"
                AddOption2(VarName, ControlNum, "Bomblet max Speed")
            Case "BombletMinSpeed"
                AddOption2(VarName, ControlNum, "Bomblet min Speed")
            Case "BombletWeaponName"
                AddOption2(VarName, ControlNum, "Bomblet Weapon Name")
            Case "LifeTime"
                AddOption2(VarName, ControlNum, "Life Time")
            Case "IsFuseDisplayed"
                AddOption2(VarName, ControlNum, "Fuse is Displayed")
            Case "AvoidsLand"
                AddOption2(VarName, ControlNum, "Homing Avoids Land")
            Case "FlyingSpeed"
                AddOption2(VarName, ControlNum, "Flying Speed")
            Case "bCanDamageLand"
                AddOption2(VarName, ControlNum, "Can Damage Land")
            Case "bCanMoveBetweenShots"
                AddOption2(VarName, ControlNum, "Move between Shots")
            Case "DamageIsPercentage"
                AddOption2(VarName, ControlNum, "Damage is Percentage")
            Case "NumberOfBullets"
                AddOption2(VarName, ControlNum, "Number of Bullets")
            Case "DischargeTime"
                AddOption2(VarName, ControlNum, "Discharge Time")
            Case "StartsArmed"
                AddOption2(VarName, ControlNum, "Starts Armed")
            Case "ArmingRadius"
                AddOption2(VarName, ControlNum, "Arming Radius")

        End Select
    End Sub

    Private Sub AddOption2(ByVal VarName As String, ByRef ControlNum As Integer, ByVal Name As String)
        'VarName is the Variable including Section Namen, e.g.: NuclearMissile_Detonation.txt|LandDamageMagnitude
        'ControlNum is the Number we are now. we have to add our own number to it.
        'Name is the Name of the Variable, e.g.: Land Damage

        Dim VarType As String = WPack.GetVariableType(VarName)
        Dim i As Integer = InStr(VarName, WPack.Seperator) + Len(WPack.Seperator)
        Dim aName As String = Mid(VarName, i)
        'Create our kinda own opinion about the control to use:
        Select Case aName
            Case "BombletWeaponName" 'And errmm maybe more...
                'skip that one.
                Exit Sub
            Case "NumBomblets"
                'special Case: only show it, when there is a Bomplet used
                If UseBomblet(VarName) Then
                    Dim aControl As New clsW3DOptionNumber(OptionList, VarName, Name, ControlNum)
                Else
                    '    Aufruf vom clsW3DOption vermeiden
                End If
            Case "BombletMaxConeAngle"
                'special Case: only show it, when there is a Bomplet used
                If UseBomblet(VarName) Then
                    Dim aControl As New clsW3DOptionNumber(OptionList, VarName, Name, ControlNum)
                Else
                    '    Aufruf vom clsW3DOption vermeiden
                End If
            Case "BombletMaxSpeed"
                'special Case: only show it, when there is a Bomplet used
                If UseBomblet(VarName) Then
                    Dim aControl As New clsW3DOptionNumber(OptionList, VarName, Name, ControlNum)
                Else
                    '    Aufruf vom clsW3DOption vermeiden
                End If
            Case "BombletMinSpeed"
                'special Case: only show it, when there is a Bomplet used
                If UseBomblet(VarName) Then
                    Dim aControl As New clsW3DOptionNumber(OptionList, VarName, Name, ControlNum)
                Else
                    '    Aufruf vom clsW3DOption vermeiden
                End If
            Case Else
                Select Case VarType
                    Case "Byte", "Short", "Integer", "UInteger", "Float", "VarNum"
                        Dim aControl As New clsW3DOptionNumber(OptionList, VarName, Name, ControlNum)
                    Case "String" ''do we even need them in, as they are basicly never changed by user?
                        Dim aControl As New clsW3DOptionText(OptionList, VarName, Name, ControlNum)
                    Case "Boolean", "BigBoolean"
                        Dim aControl As New clsW3DOptionCheck(OptionList, VarName, Name, ControlNum)
                    Case Else
                        MsgBox("Unknown VarType: " & VarType)
                End Select
        End Select
    End Sub

    Private Function UseBomblet(ByVal VarName As String) As Boolean
        'check, if the Weapon has got a Bomblet Weaponno.
        'VarName Syntax: NuclearMissile_Detonation.txt|BombletWeaponName
        Dim Section As String = Mid(VarName, 1, InStr(VarName, WPack.Seperator) - 1)
        If WPack.HasVariable(Section & WPack.Seperator & "BombletWeaponName") Then
            Dim Wert As String = WPack.Variable(Section & WPack.Seperator & "BombletWeaponName")
            Return ("" <> Wert)
        Else : Return False
        End If
    End Function
End Module
