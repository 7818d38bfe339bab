' A plain stand-in for the game and its .NET script hook, not the real one: its program. It loads the
' scripts in Scripts\ and runs the commands read from standard input (see README.md).

Friend Module Program
    Private ReadOnly scripts As New List(Of Script)

    Sub Main()
        For Each file In IO.Directory.GetFiles("Scripts", "*.dll")
            For Each type In Reflection.Assembly.LoadFrom(file).GetTypes().Where(Function(t) t.IsSubclassOf(GetType(Script)))
                scripts.Add(CType(Activator.CreateInstance(type), Script))
                Console.WriteLine($"loaded {type.Name} from {file}")
            Next
        Next
        Dim line = Console.ReadLine()
        Do Until line Is Nothing OrElse line = "quit"
            Run(line.Split(" "c))
            line = Console.ReadLine()
        Loop
    End Sub

    Private Sub Run(words As String())
        Dim player = Game.LocalPlayer.Character
        Select Case words(0)
            Case "down"
                Press(words(1), True)
            Case "up"
                Press(words(1), False)
            Case "press"
                Press(words(1), True)
                For Each s In scripts
                    s.DoTick()
                Next
                DrawFrame()
                Press(words(1), False)
            Case "wait"
                For elapsed = 1 To CInt(words(1))
                    Game.Time += 1
                    For Each s In scripts
                        ' A frame is drawn here only after a script ticks, and each such tick
                        ' redraws every script. The script hook, by contrast, raises
                        ' PerFrameDrawing on each game frame.
                        If s.Pass() Then DrawFrame()
                    Next
                Next
            Case "ped"
                Place(World.CreatePed(words(1), Point(words, 2), Nothing), words(1))
            Case "vehicle"
                Place(World.CreateVehicle(words(1), Point(words, 2)), words(1))
            Case "object"
                Place(New [Object](Point(words, 1)), "")
            Case "enter"
                If player.CurrentVehicle Is Nothing Then
                    player.CurrentVehicle = World.Things.OfType(Of Vehicle)().OrderBy(Function(v) v.Position.DistanceTo(player.Position)).FirstOrDefault()
                    If player.CurrentVehicle IsNot Nothing Then player.Position = player.CurrentVehicle.Position
                Else
                    player.CurrentVehicle = Nothing
                End If
                Console.WriteLine($"player in vehicle {If(player.CurrentVehicle?.ToString(), "none")}")
            Case "status"
                Console.WriteLine($"player {player.Model} at {player.Position} heading {player.Heading} health {player.Health} armour {player.Armor} " &
                                  $"proofs {String.Join(",", player.Proofs)} vehicle {If(player.CurrentVehicle?.ToString(), "none")} " &
                                  $"ammo {player.Weapons} ammo limit {If(Game.DisableMaxAmmoLimit, "off", "on")} group {Game.LocalPlayer.Group.MemberCount}")
                For Each thing In World.Things
                    Console.WriteLine(thing.Status())
                Next
            Case "shot"
                Game.Frame.Save(words(1), Imaging.ImageFormat.Png)
            Case Else
                Console.WriteLine($"unknown command: {words(0)}")
        End Select
    End Sub

    ' A key by its System.Windows.Forms.Keys name, going down or up.
    Private Sub Press(name As String, down As Boolean)
        Dim key = CType([Enum].Parse(GetType(Keys), name, True), Keys)
        If down Then Game.HeldKeys.Add(key) Else Game.HeldKeys.Remove(key)
        For Each s In scripts
            s.Press(key, down)
        Next
    End Sub

    Private Function Point(words As String(), first As Integer) As Vector3
        Return New Vector3(Val(words(first)), Val(words(first + 1)), Val(words(first + 2)))
    End Function

    Private Sub Place(thing As Entity, model As String)
        If thing Is Nothing Then Console.WriteLine($"refused: the game doesn't know the model {model}")
    End Sub

    ' Each frame is drawn anew on a cleared picture of Game.Resolution.
    Private Sub DrawFrame()
        Using frame = Drawing.Graphics.FromImage(Game.Frame)
            frame.Clear(Color.Black)
            For Each s In scripts
                s.Draw(frame)
            Next
        End Using
    End Sub
End Module
