' A plain stand-in for the game, not the real one: its world, the player and his group, the camera and
' the keyboard. What happens is printed.

Public Class World
    Friend Shared ReadOnly Things As New List(Of Entity)

    ''' <summary>
    ''' Both overloads only print: nothing in World.Things is damaged, pushed or set alight, unlike
    ''' with a game explosion.
    ''' </summary>
    Public Shared Sub AddExplosion(position As Vector3)
        Console.WriteLine($"explosion at {position}")
    End Sub

    Public Shared Sub AddExplosion(position As Vector3, type As ExplosionType, radius As Single, playSound As Boolean, isInvisible As Boolean, cameraShake As Single)
        Console.WriteLine($"explosion {type} at {position} radius {radius}")
    End Sub

    ' Nothing for a model that the game can't load as a ped.
    Public Shared Function CreatePed(model As Model, position As Vector3, group As RelationshipGroup) As Ped
        If Not model.IsPed Then Return Nothing
        Return New Ped(model, position) With {.RelationshipGroup = group}
    End Function

    Public Shared Function CreateVehicle(model As Model, position As Vector3) As Vehicle
        If Not model.IsVehicle Then Return Nothing
        Return New Vehicle(model, position)
    End Function

    Public Shared Function GetPeds(position As Vector3, radius As Single) As Ped()
        Return Things.OfType(Of Ped)().Where(Function(p) p.Position.DistanceTo(position) <= radius).ToArray()
    End Function

    Public Shared Function GetVehicles(position As Vector3, radius As Single) As Vehicle()
        Return Things.OfType(Of Vehicle)().Where(Function(v) v.Position.DistanceTo(position) <= radius).ToArray()
    End Function

    Public Shared Function GetAllObjects() As [Object]()
        Return Things.OfType(Of [Object])().ToArray()
    End Function
End Class

Public Class Game
    Friend Shared ReadOnly LocalPlayer As New Player
    Friend Shared ReadOnly HeldKeys As New HashSet(Of Keys)
    Friend Shared ReadOnly Frame As New Bitmap(800, 600)
    Friend Shared Time As Integer
    Public Shared ReadOnly CurrentCamera As New Camera
    Public Shared ReadOnly DefaultCamera As Camera = CurrentCamera
    Public Shared DisableMaxAmmoLimit As Boolean

    ''' <summary>
    ''' Always the fixed 800 by 600 frame here, not the size of the game's screen.
    ''' </summary>
    Public Shared Function Resolution() As Size
        Return Frame.Size
    End Function

    Public Shared Function isKeyPressed(key As Keys) As Boolean
        Return HeldKeys.Contains(key)
    End Function

    Public Shared Function isGameKeyPressed(key As GameKey) As Boolean
        Return HeldKeys.Contains(CType(key, Keys))
    End Function

    Public Shared Sub DisplayText(text As String)
        Console.WriteLine($"text: {text}")
    End Sub
End Class

' The camera looks the way the player faces.
Public Class Camera
    Public Function Heading() As Single
        Return Game.LocalPlayer.Character.Heading
    End Function

    Public Function Direction() As Vector3
        Return Game.LocalPlayer.Character.Direction
    End Function
End Class

Public Class Player
    Public ReadOnly Character As New Ped("PLAYER", New Vector3())
    Public ReadOnly Group As New Group

    ' Changes the player's model when the game knows that model.
    Public Property Model As Model
        Get
            Return Character.Model
        End Get
        Set(value As Model)
            If Not value.IsPed OrElse value.Name = Character.Model.Name Then Return
            Character.Model = value
            Console.WriteLine($"player model {value}")
        End Set
    End Property

    Public Function Skin() As Skin
        Return New Skin With {.Player = Me}
    End Function
End Class

Public Class Skin
    Friend Player As Player

    Public Property Template As SkinTemplate
        Get
            Return New SkinTemplate With {.Model = Player.Model}
        End Get
        Set(value As SkinTemplate)
            Player.Model = value.Model
        End Set
    End Property

    ' The look that the player has now.
    Public Shared Widening Operator CType(skin As Skin) As SkinTemplate
        Return skin.Template
    End Operator
End Class

Public Class SkinTemplate
    Friend Model As Model
End Class

Public Class Group
    Private ReadOnly members As New List(Of Ped)

    Public Function MemberCount() As Integer
        Return members.Count
    End Function

    Public Function isMember(ped As Ped) As Boolean
        Return members.Contains(ped)
    End Function

    Public Sub AddMember(ped As Ped)
        members.Add(ped)
    End Sub

    Public Sub RemoveAllMembers()
        members.Clear()
    End Sub

    Public Function GetEnumerator() As List(Of Ped).Enumerator
        Return members.GetEnumerator()
    End Function
End Class
