' The handgun tray and the ammo kept in the INI.
Public Class TrayTests
    ''' <summary>
    ''' Tail shared by the tray sprites: 300 by 250, no rotation, then the colour's Name as ARGB hex
    ''' text.
    ''' </summary>
    Private Const Sprite As String = " 300.0 250.0 0.0 96ffffff" & vbLf

    <Fact>
    Public Sub TrayOpensAndOnClosingStoresTheHeldGunAndGivesTheChosenOne()
        Dim folder = Started()
        ' Opening halves TimeScale; one E from the slot the tray opens on reaches the glock, 7,
        ' given with G0_Ammo's 100, while the held eagle's 40 spare rounds, not its clip of 5, are
        ' stored as G1_Ammo.
        Dim shown = Play(folder, "weapon 9 5 40 7", "key CapsLock", "key E", "key CapsLock")

        Assert.Contains("TimeScale 0.5" & vbLf, shown)
        Assert.EndsWith("TimeScale 1.0" & vbLf & "GIVE_WEAPON_TO_CHAR player 7 100 1" & vbLf & "SET_CHAR_AMMO player 7 100" & vbLf, shown)
        Assert.Contains("G1_Ammo=40" & vbLf, File.ReadAllText(IniOf(folder)))
    End Sub

    <Fact>
    Public Sub QAndEStepTheSlotWithWrap()
        ' Two Q and two E return to the slot the tray opened on, which gives id 0 with 1; the
        ' first Q from there wraps to the last slot.
        Dim shown = Play(Started(), "weapon 9 5 40 7", "key CapsLock", "key Q", "key Q", "key E", "key E", "key CapsLock")

        Assert.EndsWith("TimeScale 1.0" & vbLf & "GIVE_WEAPON_TO_CHAR player 0 1 1" & vbLf, shown)
    End Sub

    <Fact>
    Public Sub OpenTrayDrawsTheSlotInTheNextOrPrevLayout()
        ' The counts of 2 show that the draw before CapsLock adds no tray; both later draws land
        ' on G1 (E, E, then E and Q back), so only the last step's direction differs, and it picks
        ' the sprite pair and where the 100 ammo text goes.
        Dim shown = Play(Started(), "draw", "key CapsLock", "key E", "key E", "draw", "key E", "key Q", "draw")

        Assert.Equal(2, Count(shown, "DrawSprite 6 1230.0 650.0" & Sprite))
        Assert.Equal(2, Count(shown, "DrawText Press Q / E Keys 800.0 750.0 Yellow"))
        Assert.Contains("DrawSprite 9 1230.0 650.0" & Sprite & "DrawSprite 1 1150.0 710.0 128.0 90.0", shown)
        Assert.Contains("DrawText 100 1283.0 605.0 Yellow", shown)
        Assert.Contains("DrawSprite 8 1230.0 650.0" & Sprite & "DrawSprite 2 1150.0 710.0 128.0 90.0", shown)
        Assert.Contains("DrawText 100 1200.0 650.0 Yellow", shown)
    End Sub

    <Fact>
    Public Sub HolsterStoresTheHeldGunsAmmoAndATotalOfOneAsZero()
        Dim folder = Started()
        ' The unholster animation followed by none marks a holster: the CZ75's 37 spare is stored
        ' as G2_Ammo and the .50's total of 1 is stored as 0.
        Play(folder, "weapon 25 5 37 17", "anim gun@handgun unholster", "tick", "weapon 23 0 1 7", "anim", "tick")

        Assert.EndsWith("G2_Ammo=37" & vbLf & "G3_Ammo=0" & vbLf, File.ReadAllText(IniOf(folder)))
    End Sub

    <Fact>
    Public Sub AGunWithNoStoredAmmoIsDrawnEmptyAndNotGiven()
        Dim folder = Started()
        ' The first run stores G3_Ammo as 0; in the second, Q wraps to G3, which draws as two
        ' other textures, 12 and 13, and closing gives nothing.
        Play(folder, "weapon 23 0 1 7", "tick")
        Dim shown = Play(folder, "weapon 7 5 50 17", "key CapsLock", "key Q", "draw", "key CapsLock")

        Assert.Contains("DrawSprite 12 1230.0 650.0" & Sprite & "DrawSprite 13 1230.0 650.0" & Sprite, shown)
        Assert.DoesNotContain("GIVE", shown)
    End Sub

    <Fact>
    Public Sub ClosingDoesNotGiveTheGunAlreadyHeld()
        ' The held glock is the slot one E reaches, so closing gives nothing.
        Assert.DoesNotContain("GIVE", Play(Started(), "weapon 7 5 40 17", "key CapsLock", "key E", "key CapsLock"))
    End Sub

    <Fact>
    Public Sub PadOpensBrowsesAndClosesTheTray()
        ' Button 9 opens and closes the tray and 4 and 6 step it; 9 and 4 work when pressed again
        ' without a lift because each tick clears JustPressed while Buttons keeps them, and from
        ' the opening slot 4, 6, 4 ends on 23.
        Dim shown = Play(Started(), "pad on", "weapon 9 5 40 7", "press 9", "tick", "press 4", "tick", "press 6", "tick", "press 4", "tick", "draw", "press 9", "tick")

        Assert.Contains("TimeScale 0.5", shown)
        Assert.Contains("DrawText Press Left/Right Bumper X-pad Controller 800.0 750.0 Yellow", shown)
        Assert.Contains("GIVE_WEAPON_TO_CHAR player 23 100 1", shown)
    End Sub
End Class
