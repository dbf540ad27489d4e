' The shot, slide-lock and reload clips on the held handgun's objects.
Public Class ClipTests
    ''' <summary>
    ''' Builds the two lines shown when a clip starts on an object, the play call and then the speed
    ''' call, each ending in a line feed so that Count and Contains match whole calls; speed is
    ''' compared as shown text, such as 2.0.
    ''' </summary>
    Private Shared Function Clip(ByVal model As String, ByVal name As String, ByVal speed As String) As String
        Return "PLAY_OBJECT_ANIM " & model & " " & name & " Weapon_Anim 1000.0 0 1" & vbLf &
            "SET_OBJECT_ANIM_SPEED " & model & " " & name & " Weapon_Anim " & speed & vbLf
    End Function

    ''' <summary>
    ''' Each row pairs a weapon id with its model, shot clip and its INI section's Shot_speed: 7 is
    ''' G0, 9 is G1, 25 is G2 and 23 is G3, which is why only 23 expects 2.2.
    ''' </summary>
    <Theory>
    <InlineData(7, "w_glock", "G0_shot", "2.0")>
    <InlineData(9, "w_eagle", "shot2", "2.0")>
    <InlineData(25, "w_e1_cz75", "shot2", "2.0")>
    <InlineData(23, "w_e2_eagle", "eagle_shot", "2.2")>
    Public Sub ShotClipPlaysOnEachOfTheHeldGunsObjectsNearby(ByVal id As Integer, ByVal model As String, ByVal name As String, ByVal speed As String)
        ' "weapon 7 5 50 17" sets a clip of 5, 50 spare and a clip size of 17; the two objects
        ' stand 1 and 1.5 from the player at the origin, so both count as near and the clip must
        ' show twice for one tick with the fire key held.
        Dim shown = Play(Started(), "weapon " & id & " 5 50 17", "object " & model & " 1 0 0", "object " & model & " 0 -1.5 0", "hold LButton", "tick")

        Assert.Equal(2, Count(shown, Clip(model, name, speed)))
    End Sub

    <Fact>
    Public Sub ShotSpeedIsReadAlikeUnderACommaDecimalCulture()
        ' With LANG de_DE the game process's culture writes decimals with a comma, so this checks
        ' that Shot_speed=2.0 from the INI still comes out as 2.0.
        Dim shown = PlayIn("de_DE.UTF-8", Started(), "weapon 7 5 50 17", "object w_glock 1 0 0", "hold LButton", "tick")

        Assert.Contains(Clip("w_glock", "G0_shot", "2.0"), shown)
    End Sub

    <Theory>
    <InlineData(7, "w_glock", "G0_load", "0.4", 2000)>
    <InlineData(9, "w_eagle", "load2", "1.1", 2000)>
    <InlineData(25, "w_e1_cz75", "load2", "1.1", 500)>
    <InlineData(23, "w_e2_eagle", "eagle_Load", "0.4", 1500)>
    Public Sub SlideLockClipFollowsAShotAndHoldsTheScriptForItsDelay(ByVal id As Integer, ByVal model As String, ByVal name As String, ByVal speed As String, ByVal delay As Integer)
        Dim folder = Started()
        ' The stopwatch also spans the process start and the first tick, so it proves only a lower
        ' bound: the script's Wait, which sleeps the thread, held for at least the delay.
        Dim held = Stopwatch.StartNew()
        ' The first tick fires with 5 in the clip; then the key is let go and the clip set to 0 of
        ' 45, so the second tick finds the gun emptied by a shot and plays the slide-lock clip
        ' once.
        Dim shown = Play(folder, "weapon " & id & " 5 50 17", "object " & model & " 1 0 0", "hold LButton", "tick", "free LButton", "weapon " & id & " 0 45 17", "tick")

        Assert.Equal(1, Count(shown, Clip(model, name, speed)))
        Assert.True(held.ElapsedMilliseconds >= delay)
    End Sub

    <Theory>
    <InlineData(7, "w_glock", "G0_reload", "0.5")>
    <InlineData(9, "w_eagle", "reload2", "1.1")>
    <InlineData(25, "w_e1_cz75", "reload2", "1.1")>
    <InlineData(23, "w_e2_eagle", "eagle_Reload", "0.5")>
    Public Sub ReloadKeyPlaysTheReloadClip(ByVal id As Integer, ByVal model As String, ByVal name As String, ByVal speed As String)
        Dim shown = Play(Started(), "weapon " & id & " 5 50 17", "object " & model & " 1 0 0", "key R")

        Assert.Equal(1, Count(shown, Clip(model, name, speed)))
    End Sub

    <Fact>
    Public Sub NoClipPlaysForAFarOrOtherObjectOrTheLastRound()
        ' One folder serves both runs because each Play starts a new game process, so objects and
        ' weapons start afresh and only the INI carries over.
        Dim folder = Started()

        ' The glock object at 0 2 0 is 2 away, farther than the 1.5 that still counts in the shot
        ' test, and the eagle model does not match the held glock, so neither plays.
        Assert.DoesNotContain("PLAY", Play(folder, "weapon 7 5 50 17", "object w_glock 0 2 0", "object w_eagle 1 0 0", "hold LButton", "tick"))
        ' A clip of 1 is the last round, for which no shot clip plays.
        Assert.DoesNotContain("PLAY", Play(folder, "weapon 7 1 50 17", "object w_glock 1 0 0", "hold LButton", "tick"))
    End Sub

    <Fact>
    Public Sub PadButtonsPlayTheShotAndReloadClips()
        ' The pad is never switched on here, yet buttons 7 and 17 must still act; the lift and
        ' each tick's clearing of JustPressed keep the two presses apart.
        Dim shown = Play(Started(), "weapon 7 5 50 17", "object w_glock 1 0 0", "press 7", "tick", "lift 7", "press 17", "tick")

        Assert.Contains(Clip("w_glock", "G0_shot", "2.0"), shown)
        Assert.Contains(Clip("w_glock", "G0_reload", "0.5"), shown)
    End Sub

    <Fact>
    Public Sub SlideLockWaitsForAShotOnlyForG0AndG1()
        Dim folder = Started()

        ' Empty G0 and G1 guns with spare ammo get no slide-lock clip unless a shot came first.
        Assert.DoesNotContain("G0_load", Play(folder, "weapon 7 0 45 17", "object w_glock 1 0 0", "tick"))
        Assert.DoesNotContain("load2", Play(folder, "weapon 9 0 45 7", "object w_eagle 1 0 0", "tick"))
        ' The CZ75, G2, plays it from that same state with no shot, but not once its spare ammo is
        ' 0 as well.
        Assert.Contains(Clip("w_e1_cz75", "load2", "1.1"), Play(folder, "weapon 25 0 45 17", "object w_e1_cz75 1 0 0", "tick"))
        Assert.DoesNotContain("load2", Play(folder, "weapon 25 0 0 17", "object w_e1_cz75 1 0 0", "tick"))
    End Sub

    <Fact>
    Public Sub ReloadSkipsAFullClipAndTheLastRound()
        Dim folder = Started()

        ' 17 of 17 is a full clip.
        Assert.DoesNotContain("PLAY", Play(folder, "weapon 7 17 50 17", "object w_glock 1 0 0", "key R"))
        ' 0 in the clip with 1 spare is the last round.
        Assert.DoesNotContain("PLAY", Play(folder, "weapon 7 0 1 17", "object w_glock 1 0 0", "key R"))
    End Sub
End Class
