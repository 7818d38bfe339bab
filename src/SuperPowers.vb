Imports System.Drawing
Imports System.Windows.Forms

Imports GTA
Imports GTA.Native


Public Class SuperPowers
    Inherits Script

    ''' <summary>
    ''' Master toggle that every handler checks. Only the activation key in keyDown flips it.
    ''' </summary>
    Dim powersOn As Boolean = False
    ''' <summary>
    ''' Has effect only while powersOn. While both are true, general_tick sets nearby peds and
    ''' vehicles alight on each tick that the player is in a vehicle.
    ''' </summary>
    Dim fireVehicleOn As Boolean = False
    Dim PowersActivate As Integer
    ''' <summary>
    ''' Read when the script instance is built, so it holds the skin the player had at load time.
    ''' That skin is restored whenever powers are off.
    ''' </summary>
    Dim SavedSkin As SkinTemplate = Player.Skin
    Dim hkActivate As Integer
    Dim hkFusRoDah As Integer
    Dim hkFireVehicle As Integer
    ''' <summary>
    ''' Charge for the blast released in keyUp. general_tick adds 0.5 per tick while the blast key
    ''' is held, and keyUp adds it to the 15-unit base radius, then resets it to 0.5. Example: 20
    ''' held ticks give force 10.5 and a radius of 25.5.
    ''' </summary>
    Dim force As Double = 0.5
    ''' <summary>
    ''' Alpha of the screen tint drawn in GraphicsEventHandler. A blast sets it to 100 and each
    ''' drawn frame lowers it by 10, so the tint lasts about ten frames.
    ''' </summary>
    Dim effectAlpha As Double = 0
    ''' <summary>
    ''' Delay before the in-vehicle blast. general_tick lowers it by Interval per held tick, clamped
    ''' at zero, and keyUp puts it back to 500. Holding for 50 ticks or more removes the delay.
    ''' </summary>
    Dim waitTime As Short = 500
    Dim aSet As New AnimationSet("melee_counters")
    Dim anims As New AnimationSet("gestures@mp_male")
    Dim animflags As AnimationFlags = 3328
    Private iniFile As String = ".\Scripts\Super Powers.ini"
    ''' <summary>
    ''' Taken once at construction. Spawning and clearing companions both work on this one group
    ''' object.
    ''' </summary>
    Dim Group As Group = Player.Group
    ''' <summary>
    ''' ReadIniString writes "none" into the settings when the entry is absent.
    ''' </summary>
    Dim PedModel As GTA.Model = ReadIniString("Skin Name", "HotKeys", "none")
    Public Sub New()
        ' Tick handlers run every 10 ms. general_tick subtracts this same value from waitTime.
        Me.Interval = 10

        ' Passing KeyCode Or Modifiers as the default turns it into a sentinel. If it comes back
        ' unchanged, no key is stored, so a default is written.
        If Settings.GetValueKey("Powers Activate", "HotKeys", Keys.KeyCode Or Keys.Modifiers) = (Keys.KeyCode Or Keys.Modifiers) Then

            Settings.SetValue("Powers Activate", "HotKeys", Keys.F5)

        End If
        If Settings.GetValueKey("Super Air", "HotKeys", Keys.KeyCode Or Keys.Modifiers) = (Keys.KeyCode Or Keys.Modifiers) Then

            Settings.SetValue("Super Air", "HotKeys", Keys.J)

        End If

        If Settings.GetValueKey("Fire Vehicle", "HotKeys", Keys.KeyCode Or Keys.Modifiers) = (Keys.KeyCode Or Keys.Modifiers) Then

            Settings.SetValue("Fire Vehicle", "HotKeys", Keys.U)
        End If

        ' Saves any defaults written above, so the file gains these entries on the first run.
        Settings.Save()

        PowersActivate = Settings.GetValueKey("Powers Activate", "HotKeys", Keys.F5)
        hkFusRoDah = Settings.GetValueKey("Super Air", "HotKeys", Keys.J)
        hkFireVehicle = Settings.GetValueKey("Fire Vehicle", "HotKeys", Keys.F12)
        ' These three actions go through BindKey rather than keyDown. Each handler checks powersOn
        ' itself, so the keys do nothing while powers are off.
        BindKey(Settings.GetValueKey("Explosion", "HotKeys", Keys.K), AddressOf Explosion)
        BindKey(Settings.GetValueKey("Spawn Bike", "HotKeys", Keys.L), AddressOf SpawnCar)
        BindKey(Settings.GetValueKey("Burn", "HotKeys", Keys.B), AddressOf Burn)


        ' Companions spawned with the Insert key use this model.
        PedModel = ReadIniString("Skin Name", "HotKeys", "none")

    End Sub


    Private Sub msg(ByVal sMsg As String, ByVal time As Integer)
        [Function].Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", sMsg, time, 1)
    End Sub

    ''' <summary>
    ''' Returns the stored string for opt in section cat. If it is empty or absent, def is written
    ''' back first. Settings is not saved here.
    ''' </summary>
    Private Function ReadIniString(ByVal opt As String, ByVal cat As String, ByVal def As String) As String
        If Settings.GetValueString(opt, cat, "") = "" Then
            Settings.SetValue(opt, cat, def)
        End If
        Return Settings.GetValueString(opt, cat, def)
    End Function

    Private Sub keyDown(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles MyBase.KeyDown
        ' Turning powers on proofs the character against all five damage kinds before adding an
        ' explosion at its own position.
        If e.Key = PowersActivate Then
            powersOn = Not powersOn
            If powersOn Then
                Player.Character.MakeProofTo(True, True, True, True, True)

                Player.Model = ReadIniString("Skin Name", "HotKeys", "none")

                World.AddExplosion(Player.Character.Position)
                Msg("Powers ON", 3000)
            Else

                ' Only the skin is restored here. Powers_Tick reverts proofing and the ammo limit
                ' on its next tick.
                Player.Skin.Template = SavedSkin
                Msg("Powers OFF", 3000)
            End If
        End If

        ' Pressing the key only plays the first sound. The blast itself fires on release in keyUp,
        ' after general_tick has charged force while the key was held.
        If powersOn AndAlso e.Key = hkFusRoDah AndAlso Not Player.Character.isDead AndAlso Not Player.Character.isGettingUp AndAlso Not Player.Character.isGettingIntoAVehicle Then
            PlaySound(".\Scripts\SuperPowers\fdr1.wav")
        End If

        If powersOn AndAlso e.Key = Keys.Insert Then
            ' A new companion is created only while the group has fewer than 3 members.
            If Group.MemberCount < 3 Then

                Dim ped As Ped = World.CreatePed(PedModel, Player.Character.Position.Around(3), RelationshipGroup.Player)
                AddToGroup(ped)
            End If
        End If
        If powersOn AndAlso e.Key = Keys.Delete Then

            ' Each member is disarmed, killed and handed back to the engine before the group is
            ' emptied.
            For Each p As Ped In Group
                p.Weapons.RemoveAll()
                p.Die()
                p.NoLongerNeeded()
            Next
            Group.RemoveAllMembers()
        End If

        ' This state survives powers being switched off and on again.
        If powersOn AndAlso e.Key = hkFireVehicle Then
            fireVehicleOn = Not fireVehicleOn
            If fireVehicleOn Then
                msg("Fire Vehichle ON", 3000)

            Else

                msg("Fire Vehicle OFF", 3000)

            End If
        End If
    End Sub


    ''' <summary>
    ''' While powers are on, this reapplies the skin model, proofing, health and ammo on every tick.
    ''' While they are off, it clears proofing, restores the skin and re-enables the ammo limit on
    ''' every tick.
    ''' </summary>
    Private Sub Powers_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Tick
        If powersOn Then
            
            Player.Model = ReadIniString("Skin Name", "HotKeys", "none")
            Player.Character.MakeProofTo(True, True, True, True, True)

            ' Either value below 100 adds 99 to both. Example: Health 50 and Armor 100 become
            ' Health 149 and Armor 199.
            If Player.Character.Health < 100 Or Player.Character.Armor < 100 Then

                Player.Character.Health += 99

                Player.Character.Armor += 99
            End If

            If powersOn AndAlso (Exists(Player.Character.CurrentVehicle)) Then
                Player.Character.CurrentVehicle.MakeProofTo(True, True, True, True, True)
            End If

            If powersOn AndAlso (Exists(Player.Character.CurrentVehicle)) Then
                Player.Character.CurrentVehicle.CanBeDamaged = False
            End If

            If powersOn AndAlso (Exists(Player.Character.CurrentVehicle)) Then
                Player.Character.CurrentVehicle.CanBeVisiblyDamaged = False
            End If

            'Ammo
            Game.DisableMaxAmmoLimit = True
            With Player.Character
                'My Weapons
                .Weapons.BarettaShotgun.Ammo = 30000

                .Weapons.Grenades.Ammo = 30000

                .Weapons.DesertEagle.Ammo = 30000

                ' The melee weapon gets 1 rather than 30000.
                .Weapons.BaseballBat.Ammo = 1

                .Weapons.MP5.Ammo = 30000

                .Weapons.AssaultRifle_M4.Ammo = 30000

                .Weapons.SniperRifle_M40A1.Ammo = 30000

                .Weapons.RocketLauncher.Ammo = 30000
            End With

        Else

            Player.Character.MakeProofTo(False, False, False, False, False)
            Player.Skin.Template = SavedSkin

            Game.DisableMaxAmmoLimit = False
        End If
    End Sub

    ''' <summary>
    ''' Adds the explosion first, then repairs the vehicle the player is in.
    ''' </summary>
    Private Sub Explosion()

        If powersOn = True Then

            World.AddExplosion(Player.Character.Position)

            If (Exists(Player.Character.CurrentVehicle)) Then

                Player.Character.CurrentVehicle.Repair()
            End If
        End If

    End Sub

    Public Sub SpawnCar()
        If powersOn Then


            ' A radius of 0 puts the vehicle at the player's own position. NoLongerNeeded releases
            ' it to the engine.
            Dim vehicle As Vehicle = GTA.World.CreateVehicle("NRG900", Player.Character.Position.Around(0))
            vehicle.NoLongerNeeded()

        End If
    End Sub

    ''' <summary>
    ''' Runs the blast on key release, under the same guards as keyDown. It takes the camera
    ''' direction, three hit points 1, 8 and 20 units ahead, and a search sphere, then pushes
    ''' vehicles, peds and on-screen objects away. Struck peds that did not ragdoll are killed.
    ''' </summary>
    Private Sub keyUp(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles MyBase.KeyUp


        If powersOn AndAlso e.Key = hkFusRoDah AndAlso Not Player.Character.isDead AndAlso Not Player.Character.isGettingUp AndAlso Not Player.Character.isGettingIntoAVehicle Then

            Dim iForcedDist As Double
            Dim v As Vehicle = Player.Character.CurrentVehicle

            Dim iBaseDist As Double = 15 + force

            Dim oList() As GTA.Object
            Dim pList() As Ped
            Dim pedDoor As Ped = Nothing

            ' Objects are gathered before any wait, so they are the ones present at key release.
            oList = World.GetAllObjects()

            Dim cam_dir As Vector3 = GTA.Game.CurrentCamera.Direction

            ' An entity counts as hit if it is within 2 (vehicles) or 6 (peds) of the first point,
            ' within 8 of the second, or within 26 of the third.
            Dim punchableRone As Vector3 = Player.Character.Position + cam_dir
            Dim punchableRtwo As Vector3 = Player.Character.Position + (cam_dir * 8.0F)
            Dim punchableRth As Vector3 = Player.Character.Position + (cam_dir * 20.0F)

            ' In a vehicle, this waits waitTime, which holding the key shortens, then damages the
            ' player's own vehicle. On foot, the character plays a dodge animation, and the blast
            ' is cancelled if it is ragdolling one second later.
            If (Exists(v)) Then

                Wait(waitTime)


                [Function].Call("BREAK_CAR_DOOR", v, 4, False)

                [Function].Call("SMASH_CAR_WINDOW", v, 0)

                [Function].Call("SMASH_CAR_WINDOW", v, 1)

                [Function].Call("SMASH_CAR_WINDOW", v, 2)

                [Function].Call("SMASH_CAR_WINDOW", v, 3)

            Else

                If Exists(Game.DefaultCamera) Then

                    Player.Character.Heading = GTA.Game.CurrentCamera.Heading

                    Player.Character.Animation.Play(aSet, "dodge_back", 1.0F)
                    
                    Wait(1000)

                    If Player.Character.isRagdoll Then
                        Return
                    End If

                    PlaySound(".\Scripts\SuperPowers\fdr2.wav")

                End If

                ' On foot, the push direction becomes the character's facing instead of the camera
                ' direction.
                cam_dir = Player.Character.Direction

            End If

            PlaySound(".\Scripts\SuperPowers\fdr2.wav")

            Dim vecAheadCar As Vector3 = Player.Character.Position
            vecAheadCar += cam_dir

            Dim vList() As Vehicle
            ' The sphere is centred iBaseDist beyond the point 1 unit ahead. Example: force 0.5
            ' gives iBaseDist 15.5, a centre 16.5 units ahead and a radius of 15.5.
            vList = World.GetVehicles(vecAheadCar + (cam_dir * iBaseDist), iBaseDist)

            Dim iHandle As Integer
            iHandle = [Function].Call(Of Integer)("START_PTFX_ON_PED_BONE", "bang_dusty", Player.Character, 0, 1.0, 0, 0, 0, 0, &H4B5, force)

            effectAlpha = 100

            ' v is reused as the loop variable, so after this loop it no longer refers to the
            ' player's vehicle.
            For Each v In vList
                If Exists(v) Then
                    If (v.Position.DistanceTo(punchableRone) <= 2) _
                    OrElse (v.Position.DistanceTo(punchableRtwo) <= 8) _
                    OrElse (v.Position.DistanceTo(punchableRth) <= 26) Then

                        ' Push falls off linearly with distance from the point ahead, with a floor
                        ' of 1. Example: at iBaseDist 15.5, a vehicle 10 units away gets 5.5 and
                        ' one 20 units away gets 1.
                        iForcedDist = iBaseDist - vecAheadCar.DistanceTo(v.Position)

                        If (iForcedDist < 1.0) Then iForcedDist = 1.0

                        v.ApplyForce((Vector3.WorldUp * 2) + (cam_dir * iForcedDist), Vector3.WorldUp)

                        ' Vehicles within 10 units also lose windows 0 to 3 and doors 0 to 5.
                        If vecAheadCar.DistanceTo(v.Position) < 10 Then

                            [Function].Call("SMASH_CAR_WINDOW", v, 0)

                            [Function].Call("SMASH_CAR_WINDOW", v, 1)

                            [Function].Call("SMASH_CAR_WINDOW", v, 2)

                            [Function].Call("SMASH_CAR_WINDOW", v, 3)

                            [Function].Call("BREAK_CAR_DOOR", v, 0, False)

                            [Function].Call("BREAK_CAR_DOOR", v, 1, False)

                            [Function].Call("BREAK_CAR_DOOR", v, 2, False)

                            [Function].Call("BREAK_CAR_DOOR", v, 3, False)

                            [Function].Call("BREAK_CAR_DOOR", v, 4, False)

                            [Function].Call("BREAK_CAR_DOOR", v, 5, False)

                        End If

                        ' Switched off for each struck vehicle during the blast. After the final
                        ' wait it is switched back on only for vehicles then within 8 units of the
                        ' point ahead.
                        [Function].Call("SET_VEHICLE_EXPLODES_ON_HIGH_EXPLOSION_DAMAGE", v, False)


                        ' A struck vehicle's driver, if not the player, is sent cruising at speed
                        ' 100.
                        pedDoor = v.GetPedOnSeat(VehicleSeat.Driver)
                        If (Exists(pedDoor)) AndAlso (pedDoor <> Player.Character) Then
                            pedDoor.Task.ClearAll()

                            pedDoor.Task.CruiseWithVehicle(v, 100.0F, False)
                        End If

                    End If

                End If
            Next

            pList = World.GetPeds(vecAheadCar + (cam_dir * iBaseDist), iBaseDist)

            For Each p As Ped In pList
                ' Seated peds are skipped, so the CurrentVehicle branch below runs only for peds
                ' that have a vehicle but are not sitting in it.
                If (Exists(p) AndAlso p <> Player.Character AndAlso Not (p.isSittingInVehicle())) Then
                    If (p.Position.DistanceTo(punchableRone) <= 6) _
                    OrElse (p.Position.DistanceTo(punchableRtwo) <= 8) _
                    OrElse (p.Position.DistanceTo(punchableRth) <= 26) Then

                        p.Task.ClearAll()
                        p.PreventRagdoll = False


                        'This is reason for fall down Peds
                        p.Euphoria.BodyBalance.Start(5000)

                        If Exists(p.CurrentVehicle) Then

                            p.Task.ClearAll()

                            p.WillFlyThroughWindscreen = True

                            [Function].Call("SET_PED_FORCE_FLY_THROUGH_WINDSCREEN", p)


                        End If

                        iForcedDist = iBaseDist - vecAheadCar.DistanceTo(p.Position)

                        If (iForcedDist < 1.0) Then iForcedDist = 1.0

                        ' Adds the blast direction plus a quarter of world-up, scaled by the same
                        ' falloff as vehicles.
                        p.Velocity = p.Velocity + ((Vector3.WorldUp / 4) + cam_dir) * iForcedDist

                        p.ApplyForce(Vector3.WorldUp, Vector3.WorldUp)

                        p.Task.FleeFromChar(Player.Character, False, 5000)

                    End If
                End If
            Next

            For Each o As GTA.Object In oList
                ' Objects use only the sphere test and an on-screen check, not the three hit
                ' points.
                If (Exists(o)) AndAlso (o.Position.DistanceTo(vecAheadCar + (cam_dir * iBaseDist)) < iBaseDist) Then
                    If ([Function].Call(Of Boolean)("IS_OBJECT_ON_SCREEN", o)) Then

                        iForcedDist = iBaseDist - vecAheadCar.DistanceTo(o.Position)

                        If (iForcedDist < 1.0) Then iForcedDist = 1.0

                        o.Detach()

                        o.ApplyForce((Vector3.WorldUp * 2) + (cam_dir * iForcedDist), Vector3.WorldUp)

                    End If
                End If
            Next

            Wait(200)

            ' After 200 ms, peds are re-tested against the hit points at their new positions, and
            ' any that are not ragdolling are killed.
            For Each p As Ped In pList
                If (Exists(p) AndAlso p <> Player.Character AndAlso Not (p.isSittingInVehicle())) Then
                    If (p.Position.DistanceTo(punchableRone) <= 6) _
                    OrElse (p.Position.DistanceTo(punchableRtwo) <= 8) _
                    OrElse (p.Position.DistanceTo(punchableRth) <= 26) Then

                        If (Not p.isRagdoll()) Then p.Die()

                    End If
                End If
            Next

            Wait(1000)

            ' Stops the dusty effect started before the pushes, using its handle.
            [Function].Call("stop_ptfx", iHandle)

            For Each v In vList
                If (Exists(v)) AndAlso (v.Position.DistanceTo(vecAheadCar) <= 8) Then
                    [Function].Call("SET_VEHICLE_EXPLODES_ON_HIGH_EXPLOSION_DAMAGE", v, True)

                End If
            Next

            Player.Character.Invincible = False


            ' Resets charge and delay for the next press.
            force = 0.5
            waitTime = 500
        End If
    End Sub

    ''' <summary>
    ''' While the blast key is held, this charges force, counts down waitTime and, on foot, turns
    ''' the character toward the camera unless vehicle keys are pressed. It also runs the
    ''' fire-vehicle effect.
    ''' </summary>
    Private Sub general_tick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Tick


        If powersOn AndAlso Game.isKeyPressed(hkFusRoDah) AndAlso Not Player.Character.isDead AndAlso Not Player.Character.isGettingUp AndAlso Not Player.Character.isGettingIntoAVehicle Then

            If waitTime > 0 Then
                waitTime -= Interval

                If waitTime < 0 Then waitTime = 0
            End If
            ' Has no upper bound: each held tick adds 0.5.
            force += 0.5
            If Not Player.Character.isSittingInVehicle AndAlso Not Game.isGameKeyPressed(GTA.GameKey.VehicleAim) AndAlso Not Game.isGameKeyPressed(GTA.GameKey.VehicleAttack) AndAlso Not Game.isGameKeyPressed(GTA.GameKey.VehicleCinematicCam) AndAlso Not Game.isGameKeyPressed(GTA.GameKey.VehicleHandbrake) Then
                Player.Character.Task.TurnTo(Player.Character.Position + GTA.Game.CurrentCamera.Direction)
            End If

        End If

        ' Same effect as Burn, but repeated on every tick while fire mode is on and the player is
        ' in a vehicle. The player's own vehicle is excluded.
        If powersOn AndAlso fireVehicleOn AndAlso Exists(Player.Character.CurrentVehicle) Then

            Dim pos As Vector3 = Player.Character.Position

            For Each p As Ped In World.GetPeds(pos, 10.0F)

                If (Exists(p) AndAlso p <> Player.Character) Then

                    If (Not p.isOnFire) Then p.isOnFire = True
                    p.ApplyForce(Player.Character.Direction / 8.5!)

                End If

            Next

            For Each veh As Vehicle In World.GetVehicles(pos, 10.0F)

                If (Exists(veh) AndAlso veh <> Player.Character.CurrentVehicle) Then

                    veh.PetrolTankHealth = -1
                    veh.ApplyForce(Player.Character.Direction / 5.8!)

                    [Function].Call("APPLY_FORCE_TO_CAR", veh, True, 10, 10, 10, 0.5, 0.5, 0.5, True, False, True, True)

                    World.AddExplosion(veh.Position.ToGround, ExplosionType.Molotov, 5.0F, True, False, 0.0F)

                End If

            Next

        End If


    End Sub

    ''' <summary>
    ''' Draws the fading blue tint after a blast and a red charge bar that grows with force.
    ''' </summary>
    Private Sub GraphicsEventHandler(ByVal sender As Object, ByVal e As GraphicsEventArgs) Handles Me.PerFrameDrawing
        If powersOn Then
            If (effectAlpha > 0.0F) Then
                e.Graphics.DrawRectangle(CSng(GTA.Game.Resolution.Width / 2), CSng(GTA.Game.Resolution.Height / 2), _
                                         GTA.Game.Resolution.Width, GTA.Game.Resolution.Height, _
                                         System.Drawing.Color.FromArgb(CInt(effectAlpha), 0, 100, 200))
                effectAlpha -= 10
            End If

            ' Draws one rectangle per whole step from 0 to force, each i*10 wide from the same
            ' origin, so the widest sets the visible length. Example: force 3.5 draws widths 0,
            ' 10, 20 and 30.
            For i As Double = 0.0 To force Step 1
                e.Graphics.DrawRectangle(GTA.Game.Resolution.Width / 2, GTA.Game.Resolution.Height - 50, i * 10, 10, Color.FromArgb(100, 255, 0, 0))
            Next
        End If
    End Sub


    ''' <summary>
    ''' Errors such as a missing file are swallowed, so the calling handler carries on without
    ''' sound.
    ''' </summary>
    Private Sub PlaySound(ByVal sFile)
        Try
            Dim snd As New System.Media.SoundPlayer
            snd.SoundLocation = sFile
            snd.Load()

            snd.Play()
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' One-shot version of the fire effect. Peds within 10 units are set alight and nudged along
    ''' the player's facing. Other vehicles within 10 units get forces and a molotov explosion at
    ''' ground level.
    ''' </summary>
    Private Sub Burn()
        If powersOn = True Then

            Dim pos As Vector3 = Player.Character.Position

            For Each p As Ped In World.GetPeds(pos, 10.0F)

                If (Exists(p) AndAlso p <> Player.Character) Then

                    If (Not p.isOnFire) Then p.isOnFire = True
                    p.ApplyForce(Player.Character.Direction / 8.5!)

                End If

            Next

            For Each veh As Vehicle In World.GetVehicles(pos, 10.0F)

                If (Exists(veh) AndAlso veh <> Player.Character.CurrentVehicle) Then

                    veh.PetrolTankHealth = -1
                    veh.ApplyForce(Player.Character.Direction / 5.8!)

                    [Function].Call("APPLY_FORCE_TO_CAR", veh, True, 10, 10, 10, 0.5, 0.5, 0.5, True, False, True, True)

                    World.AddExplosion(veh.Position.ToGround, ExplosionType.Molotov, 5.0F, True, False, 0.0F)

                End If

            Next

        End If
    End Sub


    ''' <summary>
    ''' Turns a spawned ped into a companion, unless it does not exist or is already a member. It
    ''' gives the ped the player's current weapon and an MP5 with 30000 ammo each and damage
    ''' proofing. It puts the ped in relationship group 0, with companion relations and no damage
    ''' from that group, then adds it to Group.
    ''' </summary>
    Private Sub AddToGroup(ByVal p As GTA.Ped)
        If Not Exists(p) Then Exit Sub
        If Group.isMember(p) Then Exit Sub
        p.CurrentRoom = Player.Character.CurrentRoom
        p.WillDoDrivebys = True
        p.PriorityTargetForEnemies = True
        p.DuckWhenAimedAtByGroupMember = False
        p.SetPathfinding(True, True, True)
        p.AlwaysDiesOnLowHealth = True
        p.Accuracy = 100
        p.MakeProofTo(True, True, True, True, True)
        Dim m As GTA.Weapon = Player.Character.Weapons.Current
        p.Weapons(m).Ammo = 30000
        p.Weapons.MP5.Ammo = 30000
        p.Weapons.Select(m)
        p.RelationshipGroup = 0
        p.ChangeRelationship(0, [GTA].Relationship.Companion)
        p.CantBeDamagedByRelationshipGroup(0, True)
        Group.AddMember(p)
        ' Displays the new member count.
        GTA.Game.DisplayText(Group.MemberCount & " Duplicate")
    End Sub

End Class
