' A plain stand-in for the game's .NET script hook, not the real one: its value types, enums and natives.

Public Structure Vector3
    Private Shared ReadOnly random As New Random
    Public Shared ReadOnly WorldUp As New Vector3(0, 0, 1)
    Public X, Y, Z As Single

    Public Sub New(x As Single, y As Single, z As Single)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    Public Shared Operator +(a As Vector3, b As Vector3) As Vector3
        Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
    End Operator

    Public Shared Operator -(a As Vector3, b As Vector3) As Vector3
        Return New Vector3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
    End Operator

    Public Shared Operator *(a As Vector3, scale As Single) As Vector3
        Return New Vector3(a.X * scale, a.Y * scale, a.Z * scale)
    End Operator

    Public Shared Operator /(a As Vector3, scale As Single) As Vector3
        Return New Vector3(a.X / scale, a.Y / scale, a.Z / scale)
    End Operator

    Public Function DistanceTo(other As Vector3) As Single
        Return Math.Sqrt((X - other.X) ^ 2 + (Y - other.Y) ^ 2 + (Z - other.Z) ^ 2)
    End Function

    ' A point that far away in a random direction on the ground plane.
    Public Function Around(distance As Single) As Vector3
        Dim angle = random.NextDouble() * 2 * Math.PI
        Return New Vector3(X + distance * Math.Cos(angle), Y + distance * Math.Sin(angle), Z)
    End Function

    ' The ground is flat, at Z = 0.
    Public Function ToGround() As Vector3
        Return New Vector3(X, Y, 0)
    End Function

    Public Overrides Function ToString() As String
        Return FormattableString.Invariant($"({X:0.##}, {Y:0.##}, {Z:0.##})")
    End Function
End Structure

' A model name; the game loads only the ones that it knows.
Public Structure Model
    ''' <summary>
    ''' Only these three ped and three vehicle names count as known here, whereas the game knows
    ''' many more models.
    ''' </summary>
    Private Shared ReadOnly PedModels As String() = {"PLAYER", "M_Y_COP", "F_Y_NURSE"}
    Private Shared ReadOnly VehicleModels As String() = {"NRG900", "ADMIRAL", "PCJ"}
    Friend Name As String

    Public Shared Widening Operator CType(name As String) As Model
        Return New Model With {.Name = name.ToUpperInvariant()}
    End Operator

    Friend Function IsPed() As Boolean
        Return PedModels.Contains(Name)
    End Function

    Friend Function IsVehicle() As Boolean
        Return VehicleModels.Contains(Name)
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Structure

Public Class AnimationSet
    Friend ReadOnly Name As String

    Public Sub New(name As String)
        Me.Name = name
    End Sub
End Class

Public Enum AnimationFlags
    None = 0
End Enum

Public Enum RelationshipGroup
    Player = 0
End Enum

Public Enum Relationship
    Companion
End Enum

Public Enum VehicleSeat
    Driver = -1
End Enum

Public Enum ExplosionType
    Molotov
End Enum

' Each game key the script names, on the keyboard key that it has here.
Public Enum GameKey
    VehicleAim = Keys.RButton
    VehicleAttack = Keys.LButton
    VehicleCinematicCam = Keys.R
    VehicleHandbrake = Keys.Space
End Enum

Public Enum Weapon
    Unarmed
    BaseballBat
    Grenades
    DesertEagle
    BarettaShotgun
    MP5
    AssaultRifle_M4
    SniperRifle_M40A1
    RocketLauncher
End Enum

Namespace Native
    ' The game's natives: each call is printed with its arguments.
    Public Class [Function]
        Private Shared effects As Integer

        Public Shared Sub [Call](name As String, ParamArray args As Object())
            Console.WriteLine($"native {name}({String.Join(", ", args)})")
        End Sub

        Public Shared Function [Call](Of T)(name As String, ParamArray args As Object()) As T
            [Call](name, args)
            ' Any other native gives the default of T here, not what the game would return.
            Select Case name
                Case "START_PTFX_ON_PED_BONE"
                    effects += 1
                    Return CType(CObj(effects), T)
                Case "IS_OBJECT_ON_SCREEN"
                    Dim player = Game.LocalPlayer.Character
                    Dim ahead = CType(args(0), GTA.Object).Position - player.Position
                    Dim look = Game.CurrentCamera.Direction
                    ' On screen here means only in front of the player's facing, by the sign of
                    ' the dot product, with no check of distance or field of view.
                    Return CType(CObj(ahead.X * look.X + ahead.Y * look.Y + ahead.Z * look.Z > 0), T)
            End Select
            Return Nothing
        End Function
    End Class
End Namespace
