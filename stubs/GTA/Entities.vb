' A plain stand-in for the game, not the real one: the peds, vehicles and objects of its world.
' Values are kept for `status`; what the game would do is printed. No physics but forces adding to velocity.

Public MustInherit Class Entity
    Private Shared count As Integer
    Private ReadOnly handle As Integer = count + 1
    Friend Model As Model
    Friend Proofs(4) As Boolean
    Public Position, Velocity As Vector3

    Friend Sub New(model As Model, position As Vector3)
        count = handle
        Me.Model = model
        Me.Position = position
        World.Things.Add(Me)
        Console.WriteLine($"created {Me} at {position}")
    End Sub

    Public Sub MakeProofTo(bullet As Boolean, fire As Boolean, explosion As Boolean, collision As Boolean, melee As Boolean)
        Proofs = {bullet, fire, explosion, collision, melee}
    End Sub

    ''' <summary>
    ''' The rotation argument is ignored in this stub, and only direction is added to Velocity,
    ''' unlike the game, which also turns the entity by the rotation.
    ''' </summary>
    Public Sub ApplyForce(direction As Vector3, Optional rotation As Vector3 = Nothing)
        Velocity += direction
    End Sub

    ''' <summary>
    ''' An empty body here: the entity stays in World.Things, whereas the game would be free to
    ''' remove it.
    ''' </summary>
    Public Sub NoLongerNeeded()
    End Sub

    Public Shared Operator =(a As Entity, b As Entity) As Boolean
        Return a Is b
    End Operator

    Public Shared Operator <>(a As Entity, b As Entity) As Boolean
        Return a IsNot b
    End Operator

    Public Overrides Function ToString() As String
        Return $"{Me.GetType().Name.ToLowerInvariant()}#{handle} {Model}".TrimEnd()
    End Function

    ' The line that `status` prints.
    Friend Overridable Function Status() As String
        Return $"{Me} at {Position} velocity {Velocity}"
    End Function
End Class

Public Class Ped
    Inherits Entity
    Public Heading As Single
    Public Health As Integer = 100, Armor As Integer
    Public CurrentVehicle As Vehicle
    Public isOnFire, Invincible, PreventRagdoll, WillFlyThroughWindscreen, WillDoDrivebys, PriorityTargetForEnemies, DuckWhenAimedAtByGroupMember, AlwaysDiesOnLowHealth As Boolean
    Public CurrentRoom, Accuracy As Integer
    Public RelationshipGroup As RelationshipGroup
    ' Nobody in the stand-in takes time to get up or into a vehicle.
    Public ReadOnly isGettingUp, isGettingIntoAVehicle As Boolean
    Public ReadOnly Weapons As New WeaponCollection
    Public ReadOnly Task As New PedTasks With {.Ped = Me}
    Public ReadOnly Animation As PedTasks = Task
    Public ReadOnly Euphoria As New Euphoria With {.BodyBalance = New BodyBalance With {.Ped = Me}}
    Friend RagdollUntil As Integer

    Friend Sub New(model As Model, position As Vector3)
        MyBase.New(model, position)
    End Sub

    Public Function Direction() As Vector3
        Dim radians = Heading * Math.PI / 180
        Return New Vector3(-Math.Sin(radians), Math.Cos(radians), 0)
    End Function

    Public Function isDead() As Boolean
        Return Health <= 0
    End Function

    Public Function isRagdoll() As Boolean
        Return Game.Time < RagdollUntil
    End Function

    Public Function isSittingInVehicle() As Boolean
        Return CurrentVehicle IsNot Nothing
    End Function

    Public Sub Die()
        Health = 0
        Console.WriteLine($"{Me} dies")
    End Sub

    ''' <summary>
    ''' Empty in this stub, so the ped's pathfinding stays as it was, unlike in the game.
    ''' </summary>
    Public Sub SetPathfinding(useLadders As Boolean, dropFromHeights As Boolean, climbOvers As Boolean)
    End Sub

    ''' <summary>
    ''' Empty in this stub: no relationship is recorded, unlike in the game.
    ''' </summary>
    Public Sub ChangeRelationship(group As RelationshipGroup, relationship As Relationship)
    End Sub

    Public Sub CantBeDamagedByRelationshipGroup(group As RelationshipGroup, value As Boolean)
        Console.WriteLine($"{Me} can't be damaged by {group}: {value}")
    End Sub

    Friend Overrides Function Status() As String
        Return $"{MyBase.Status()} health {Health}{If(isDead, " dead", "")}{If(isOnFire, " on fire", "")}{If(isRagdoll, " ragdoll", "")} {Weapons}".TrimEnd()
    End Function
End Class

Public Class Vehicle
    Inherits Entity
    Public PetrolTankHealth As Single = 1000
    Public CanBeDamaged As Boolean = True, CanBeVisiblyDamaged As Boolean = True

    Friend Sub New(model As Model, position As Vector3)
        MyBase.New(model, position)
    End Sub

    Public Function GetPedOnSeat(seat As VehicleSeat) As Ped
        ' The seat argument is ignored here. This gives the first-created ped whose CurrentVehicle
        ' is this vehicle, whereas the game returns the ped on the named seat.
        Return World.Things.OfType(Of Ped)().FirstOrDefault(Function(p) p.CurrentVehicle Is Me)
    End Function

    Public Sub Repair()
        PetrolTankHealth = 1000
        Console.WriteLine($"{Me} repaired")
    End Sub

    Friend Overrides Function Status() As String
        Return $"{MyBase.Status()} health {PetrolTankHealth} proofs {String.Join(",", Proofs)} can be damaged {CanBeDamaged} visibly {CanBeVisiblyDamaged}"
    End Function
End Class

Public Class [Object]
    Inherits Entity

    Friend Sub New(position As Vector3)
        MyBase.New(Nothing, position)
    End Sub

    Public Sub Detach()
        Console.WriteLine($"{Me} detached")
    End Sub
End Class

Public Class WeaponSlot
    Public Ammo As Integer
End Class

Public Class WeaponCollection
    Private ReadOnly slots As New Dictionary(Of Weapon, WeaponSlot)
    Public ReadOnly Property BarettaShotgun As WeaponSlot = Me(Weapon.BarettaShotgun)
    Public ReadOnly Property Grenades As WeaponSlot = Me(Weapon.Grenades)
    Public ReadOnly Property DesertEagle As WeaponSlot = Me(Weapon.DesertEagle)
    Public ReadOnly Property BaseballBat As WeaponSlot = Me(Weapon.BaseballBat)
    Public ReadOnly Property MP5 As WeaponSlot = Me(Weapon.MP5)
    Public ReadOnly Property AssaultRifle_M4 As WeaponSlot = Me(Weapon.AssaultRifle_M4)
    Public ReadOnly Property SniperRifle_M40A1 As WeaponSlot = Me(Weapon.SniperRifle_M40A1)
    Public ReadOnly Property RocketLauncher As WeaponSlot = Me(Weapon.RocketLauncher)
    Public Current As Weapon

    Default Public ReadOnly Property Item(weapon As Weapon) As WeaponSlot
        Get
            If Not slots.ContainsKey(weapon) Then slots(weapon) = New WeaponSlot
            Return slots(weapon)
        End Get
    End Property

    Public Sub [Select](weapon As Weapon)
        Current = weapon
    End Sub

    Public Sub RemoveAll()
        For Each slot In slots.Values
            slot.Ammo = 0
        Next
        Current = Weapon.Unarmed
    End Sub

    ' The ammo of each weapon that has any.
    Public Overrides Function ToString() As String
        Return String.Join(" ", slots.Where(Function(s) s.Value.Ammo > 0).Select(Function(s) $"{s.Key}={s.Value.Ammo}"))
    End Function
End Class

' A ped's tasks and animations: the game carries them out; the stand-in prints them.
Public Class PedTasks
    Friend Ped As Ped

    Public Sub ClearAll()
        Console.WriteLine($"{Ped} task: clear all")
    End Sub

    Public Sub CruiseWithVehicle(vehicle As Vehicle, speed As Single, obeyTrafficLaws As Boolean)
        Console.WriteLine($"{Ped} task: cruise with {vehicle} at {speed}")
    End Sub

    Public Sub FleeFromChar(other As Ped, onPavements As Boolean, duration As Integer)
        Console.WriteLine($"{Ped} task: flee from {other} for {duration} ms")
    End Sub

    Public Sub TurnTo(position As Vector3)
        Console.WriteLine($"{Ped} task: turn to {position}")
    End Sub

    Public Sub Play(animationSet As AnimationSet, name As String, speed As Single)
        Console.WriteLine($"{Ped} animation: {animationSet.Name} {name}")
    End Sub
End Class

Public Class Euphoria
    Public BodyBalance As BodyBalance
End Class

Public Class BodyBalance
    Friend Ped As Ped

    ' The ped goes ragdoll for that long.
    Public Sub Start(duration As Integer)
        Ped.RagdollUntil = Game.Time + duration
        Console.WriteLine($"{Ped} ragdoll for {duration} ms")
    End Sub
End Class
