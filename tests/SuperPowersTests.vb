' Each test runs the stand-in game on the built script as its program does, typing what a user types.
Public Class SuperPowersTests
    ''' <summary>
    ''' An ini whose HotKeys section sets Skin Name to the cop model; with it the tests expect the
    ''' player to become M_Y_COP while powers are on, and the bodyguards to take that model.
    ''' </summary>
    Private Const Cop As String = "[HotKeys]" & vbLf & "Skin Name=M_Y_COP"
    ''' <summary>
    ''' The player, ped#1, stands at the origin facing +Y. This adds the cop ped#2 5 m ahead, the
    ''' nurse ped#3 30 m ahead, the ADMIRAL vehicle#4 5 m behind and the PCJ vehicle#5 at the
    ''' origin. So enter picks the PCJ, at distance 0, over the ADMIRAL at 5, and F5 then turns
    ''' powers on.
    ''' </summary>
    Private Shared ReadOnly NearAndDriving As String() = {"ped M_Y_COP 0 5 0", "ped F_Y_NURSE 0 30 0", "vehicle ADMIRAL 0 -5 0", "vehicle PCJ 0 0 0", "enter", "press F5"}
    ''' <summary>
    ''' Set by each Play call and read by IniFile and Pixel, so those point at the last run's
    ''' folder.
    ''' </summary>
    Private folder As String

    ' Runs a fresh copy of the built game folder (game/) with that ini, or none, and returns what it printed.
    Private Function Play(ini As String, ParamArray commands As String()) As String
        Dim built = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../game"))
        ' GetTempFileName leaves an empty file behind; the .game suffix gives a new path beside
        ' it, which the copy loop creates as a directory.
        folder = IO.Path.GetTempFileName() & ".game"
        For Each file In IO.Directory.GetFiles(built, "*", IO.SearchOption.AllDirectories)
            ' The file's path relative to built is appended to folder, so every subfolder, Scripts
            ' included, is recreated.
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(folder & file.Substring(built.Length)))
            IO.File.Copy(file, folder & file.Substring(built.Length))
        Next
        ' Drops any ini copied from the build, so the run sees only the given ini, or none when
        ' ini is Nothing; File.Delete does not throw when the file is absent.
        IO.File.Delete(IniFile())
        If ini IsNot Nothing Then IO.File.WriteAllText(IniFile(), ini)
        Dim start As New ProcessStartInfo("mono", "GTA.exe") With {.WorkingDirectory = folder, .UseShellExecute = False,
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim game = Process.Start(start)
        ' Reading standard error in the background keeps the child from blocking on a full error
        ' pipe while the test waits on standard output.
        game.BeginErrorReadLine()
        ' All commands go in at once and input is then closed, so the program's ReadLine returns
        ' Nothing after the last one, the program ends and ReadToEnd returns.
        game.StandardInput.Write(String.Join(vbLf, commands) & vbLf)
        game.StandardInput.Close()
        Return game.StandardOutput.ReadToEnd()
    End Function

    Private Function IniFile() As String
        Return IO.Path.Combine(folder, "Scripts", "Super Powers.ini")
    End Function

    Private Shared Function Players(output As String) As String()
        ' Only status lines match: the enter command's "player in vehicle" line has "vehicle", not
        ' "at", after its second word. Output order is kept, so index 0 is the first status.
        Return Regex.Matches(output, "(?m)^player \S+ at .*").Cast(Of Match)().Select(Function(m) m.Value).ToArray()
    End Function

    Private Function Pixel(shot As String, x As Integer, y As Integer) As Color
        Return New Bitmap(IO.Path.Combine(folder, shot)).GetPixel(x, y)
    End Function

    <Fact>
    Public Sub LoadWritesTheDefaultHotkeysAndKeepsEditedOnes()
        ' No ini and no commands: loading alone is expected to write the default hotkeys, Skin
        ' Name=none among them.
        Play(Nothing)
        Assert.Matches("Skin Name=none\s+Powers Activate=F5\s+Super Air=J\s+Fire Vehicle=U", IO.File.ReadAllText(IniFile()))
        ' With F6 as the powers key, both F5 presses must do nothing and F6 alone turns powers on;
        ' the edited key must survive in the saved file.
        Dim output = Play("[HotKeys]" & vbLf & "Powers Activate=F6", "press F5", "press F6", "press F5")
        Assert.Contains("Powers ON", output)
        Assert.DoesNotContain("Powers OFF", output)
        Assert.Contains("Powers Activate=F6", IO.File.ReadAllText(IniFile()))
    End Sub

    <Fact>
    Public Sub PowersKeyTurnsThePowersOnWithTheSkinAndOffWithTheSavedOne()
        Dim output = Play(Cop, "press F5", "status", "press F5", "status")
        ' The player ped is created when the script's constructor first reaches Game.LocalPlayer,
        ' before the loaded line is printed, so it takes handle 1.
        Assert.Matches("^created ped#1 PLAYER .*\nloaded", output)
        Assert.Matches("explosion at \(0, 0, 0\)\n.*Powers ON[\s\S]*Powers OFF", output)
        ' The first status is taken with powers on, the second after F5 has turned them off again.
        Assert.Matches("^player M_Y_COP .* proofs True,True,True,True,True ", Players(output)(0))
        Assert.Matches("^player PLAYER .* proofs False,False,False,False,False ", Players(output)(1))
    End Sub

    <Fact>
    Public Sub PowersKeepThePlayerAndHisVehicleUpWhileOn()
        Dim output = Play(Nothing, "vehicle PCJ 0 0 0", "enter", "press F5", "wait 10", "status", "press F5", "status")
        ' Health and armour must be 100 or more, with 30000 rounds of MP5 and of rockets and the
        ' ammo limit off; vehicle#2 below is the PCJ.
        Assert.Matches("health [1-9]\d\d+ armour [1-9]\d\d+ proofs True,True,True,True,True .* MP5=30000 .* RocketLauncher=30000 ammo limit off", Players(output)(0))
        Assert.Matches("(?m)^vehicle#2 .* proofs True,True,True,True,True can be damaged False visibly False", output)
        Assert.Matches("proofs False,False,False,False,False .* ammo limit on", Players(output)(1))
    End Sub

    <Fact>
    Public Sub SuperAirOnFootKnocksOverAndPushesWhatIsAhead()
        ' Heading 0 faces +Y, so the cop at 5, the ADMIRAL at about 8 and object#4 at 3 are ahead.
        ' object#5 at -3 is behind and must not be detached. J is held for 50 ms.
        Dim output = Play(Nothing, "ped M_Y_COP 0 5 0", "vehicle ADMIRAL 1 8 0", "object 0 3 0", "object 0 -3 0",
                          "press F5", "down J", "wait 50", "up J", "status")
        Assert.Contains("ped#2 M_Y_COP task: flee from ped#1 PLAYER", output)
        Assert.Matches("(?m)^ped#2 .* velocity \(0, [1-9].* ragdoll", output)
        Assert.Matches("SMASH_CAR_WINDOW\(vehicle#3 ADMIRAL, 0\)[\s\S]*BREAK_CAR_DOOR\(vehicle#3 ADMIRAL, 5, False\)", output)
        Assert.Matches("(?m)^vehicle#3 .* velocity \(0, [1-9]", output)
        Assert.Matches("object#4 detached[\s\S]*\nobject#4 at .* velocity \(0, [1-9]", output)
        Assert.DoesNotContain("object#5 detached", output)
    End Sub

    <Fact>
    Public Sub SuperAirInAVehicleBreaksItsOwnWindowsAndBonnetFirst()
        Dim output = Play(Nothing, "vehicle PCJ 0 0 0", "enter", "press F5", "press J")
        ' In a vehicle, J is expected to break its own door 4 and smash four windows before the
        ' particle effect starts, and not to play the on-foot dodge_back animation.
        Assert.Matches("BREAK_CAR_DOOR\(vehicle#2 PCJ, 4, False\)\n(native SMASH_CAR_WINDOW\(vehicle#2 PCJ, \d\)\n){4}native START_PTFX", output)
        Assert.DoesNotContain("dodge_back", output)
    End Sub

    <Fact>
    Public Sub OverlayShowsTheChargeGrowingAndTheFlashFading()
        Play(Nothing, "press F5", "down J", "wait 10", "shot early.png", "wait 90", "shot late.png",
             "up J", "wait 10", "shot flash1.png", "wait 10", "shot flash2.png")
        ' After 10 ms of holding J the charge pixel at 415, 550 is still black, and after 100 ms
        ' it has red. The flash at the frame's centre keeps some blue but less 10 ms later.
        Assert.Equal(0, Pixel("early.png", 415, 550).R)
        Assert.NotEqual(0, Pixel("late.png", 415, 550).R)
        Dim first = Pixel("flash1.png", 400, 300).B, second = Pixel("flash2.png", 400, 300).B
        Assert.True(first > second AndAlso second > 0)
    End Sub

    ' Fire reaches the peds and vehicles within 10 m, but not the player and his own vehicle.
    Private Shared Sub AssertBurnt(output As String)
        Assert.Matches("(?m)^ped#2 .* on fire", output)
        Assert.DoesNotMatch("(?m)^ped#[13] .* on fire", output)
        Assert.Contains("explosion Molotov at (0, -5, 0) radius 5", output)
        Assert.DoesNotContain("explosion Molotov at (0, 0, 0)", output)
    End Sub

    <Fact>
    Public Sub FireVehicleBurnsWhatIsNearWhileDriving()
        Dim output = Play(Nothing, NearAndDriving.Concat({"press U", "wait 10", "status", "press U"}).ToArray())
        Assert.Matches("Fire Vehichle ON[\s\S]*Fire Vehicle OFF", output)
        AssertBurnt(output)
    End Sub

    <Fact>
    Public Sub BurnKeyBurnsWhatIsNear()
        Dim output = Play(Nothing, NearAndDriving.Concat({"press B", "status"}).ToArray())
        AssertBurnt(output)
        ' vehicle#4 is the ADMIRAL; its petrol tank health is expected to be -1 after the burn.
        Assert.Matches("(?m)^vehicle#4 .* health -1 ", output)
    End Sub

    <Fact>
    Public Sub InsertAddsUpToThreeArmedBodyguardsOfTheSkin()
        ' Four presses but only three duplicates: the fourth is expected to add nobody once three
        ' are in the group.
        Dim output = Play(Cop, "press F5", "press Insert", "press Insert", "press Insert", "press Insert", "status")
        Assert.Equal({"1 Duplicate", "2 Duplicate", "3 Duplicate"}, Regex.Matches(output, "\d Duplicate").Cast(Of Match)().Select(Function(m) m.Value))
        Assert.EndsWith("group 3", Players(output)(0))
        Assert.Equal(3, Regex.Matches(output, "(?m)^ped#[2-9] M_Y_COP at .* MP5=30000").Count)
        ' Without the ini the skin stays none, and Insert is expected to add nobody.
        output = Play(Nothing, "press F5", "press Insert", "status")
        Assert.EndsWith("group 0", Players(output)(0))
    End Sub

    <Fact>
    Public Sub DeleteKillsEveryBodyguard()
        Dim output = Play(Cop, "press F5", "press Insert", "press Insert", "press Delete", "status")
        Assert.EndsWith("group 0", Players(output)(0))
        ' Both bodyguards, ped#2 and ped#3, are expected dead and out of the group.
        Assert.Equal(2, Regex.Matches(output, "(?m)^ped#[2-9] .* dead").Count)
    End Sub

    <Fact>
    Public Sub ExplosionKeyBlowsUpAtThePlayerAndRepairsHisVehicle()
        ' enter moves the player onto the PCJ at (3, 4, 0), so K's explosion is expected there,
        ' followed by vehicle#2's repair.
        Dim output = Play(Nothing, "vehicle PCJ 3 4 0", "enter", "press F5", "press K")
        Assert.Matches("Powers ON[\s\S]*explosion at \(3, 4, 0\)\nvehicle#2 PCJ repaired", output)
    End Sub

    <Fact>
    Public Sub SpawnBikeKeyPutsAnNrg900AtThePlayer()
        ' The player is ped#1 at the origin, so the bike becomes vehicle#2 at (0, 0, 0).
        Assert.Contains("created vehicle#2 NRG900 at (0, 0, 0)", Play(Nothing, "press F5", "press L"))
    End Sub

    <Fact>
    Public Sub PowerKeysDoNothingWhilePowersAreOff()
        ' F5 is never pressed, so none of these keys may print any sign below, even with a ped, a
        ' vehicle and 10 ms of ticks.
        Dim output = Play(Cop, "ped M_Y_COP 0 5 0", "vehicle ADMIRAL 0 -5 0", "enter",
                          "press K", "press L", "press B", "press Insert", "press J", "press U", "wait 10", "status")
        For Each sign In {"explosion", "native", "text:", "NRG900", "task:", "ragdoll", "on fire"}
            Assert.DoesNotContain(sign, output)
        Next
    End Sub
End Class
