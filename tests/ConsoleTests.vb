' Slow motion, the console commands and XControls.
Public Class ConsoleTests
    ''' <summary>
    ''' Prefix of each on-screen message call as shown; the message text follows, then the two
    ''' numbers the script passes with it.
    ''' </summary>
    Private Const Message As String = "PRINT_STRING_WITH_LITERAL_STRING_NOW STRING "

    <Fact>
    Public Sub GunslowLetsTheLeftKeyToggleTheTimeScale()
        ' The first Left comes before gunslow and the last after it is off again, and the exact
        ' match proves both do nothing; the two Lefts between switch TimeScale to 0.5 and back to
        ' 1, which Show formats as "1.0".
        Dim shown = Play(Started(), "key Left", "console gunslow", "key Left", "key Left", "console gunslow", "key Left")

        Assert.Equal(Message & "Slow mode active 1000 1" & vbLf & "TimeScale 0.5" & vbLf & Message & "TIME SPEED X 0.5 2000 1" & vbLf &
            "TimeScale 1.0" & vbLf & Message & "TIME SPEED Normal 2000 1" & vbLf & Message & "Slow mode Deactivated 1000 1" & vbLf, shown)
    End Sub

    <Fact>
    Public Sub GunanimSwitchesTheScriptOffAndOn()
        ' The fire key stays held over both ticks, so the single shot clip can only come from the
        ' tick after gunanim is given again; CapsLock while off must not open the tray, which
        ' would show a TimeScale line.
        Dim shown = Play(Started(), "weapon 7 5 50 17", "object w_glock 1 0 0", "hold LButton", "console gunanim", "tick", "key CapsLock", "console gunanim", "tick")

        Assert.Equal(1, Count(shown, "PLAY_OBJECT_ANIM w_glock G0_shot"))
        Assert.DoesNotContain("TimeScale", shown)
    End Sub

    <Fact>
    Public Sub NotreloadSwitchesTheSlideLockClipOffAndOn()
        ' The CZ75 at 0 of 45 plays its slide-lock clip on a tick alone, so a count of 1 shows
        ' that the first tick, after notreload, played nothing.
        Dim shown = Play(Started(), "weapon 25 0 45 17", "object w_e1_cz75 1 0 0", "console notreload", "tick", "console notreload", "tick")

        Assert.Equal(1, Count(shown, "PLAY_OBJECT_ANIM w_e1_cz75 load2"))
    End Sub

    <Fact>
    Public Sub Playo7PlaysTheCz75LoadClipOnEveryCz75Object()
        ' The first CZ75 stands 50 away, so a count of 2 shows that playo7 ignores distance yet
        ' skips the glock; its play call ends in 1 1 where shot clips end in 0 1.
        Dim shown = Play(Started(), "object w_e1_cz75 0 50 0", "object w_glock 1 0 0", "object w_e1_cz75 1 0 0", "console playo7")

        Assert.StartsWith(Message & "Starting 2000 1" & vbLf, shown)
        Assert.Equal(2, Count(shown, "PLAY_OBJECT_ANIM w_e1_cz75 load2 Weapon_Anim 1000.0 1 1" & vbLf))
        Assert.Equal(2, Count(shown, "SET_OBJECT_ANIM_SPEED w_e1_cz75 load2 Weapon_Anim 1.1" & vbLf))
        Assert.DoesNotContain("w_glock", shown)
    End Sub

    <Fact>
    Public Sub XControlsReadThePadAsTheStartSetsIt()
        ' These calls run Start inside the test's own process rather than through Play, setting
        ' the pad flag, four stick values and button 14 as both held and just pressed, which
        ' XControls then reads through the natives.
        Start.Command("pad on")
        Start.Command("stick 10 20 30 40")
        Start.Command("press 14")
        Dim pad As New Gun_Anim_Solrolin_Calridor.XControls

        Assert.True(pad.usingController)
        pad.UpdateAnalogueSticksData()
        Assert.Equal({10, 20, 30, 40}, New Integer() {pad.leftSitck_x.Value, pad.leftSitck_y.Value, pad.rightStick_x.Value, pad.rightStick_y.Value})
        Assert.True(pad.isButtonDown(14))
        ' The expected counter values come from these calls alone: 2 here, then back to 0 from
        ' 9999 after one more button read.
        Assert.Equal(2, pad.PacketNumber)
        pad.PacketNumber = 9999
        Assert.True(pad.isButtonDown(14))
        Assert.Equal(0, pad.PacketNumber)
        ' New stick values are given, yet the read is expected to stay 10, so this second update
        ' must not take them.
        Start.Command("stick 1 2 3 4")
        pad.UpdateAnalogueSticksData()
        Assert.Equal(10, pad.leftSitck_x.Value)

        ' With the pad off, the button reads false, the counter keeps the 1 set here and the
        ' sticks keep 10.
        Start.Command("pad off")
        pad.PacketNumber = 1
        pad.UpdateAnalogueSticksData()
        Assert.False(pad.usingController)
        Assert.False(pad.isButtonDown(14))
        Assert.Equal(1, pad.PacketNumber)
        Assert.Equal(10, pad.leftSitck_x.Value)
    End Sub
End Class
