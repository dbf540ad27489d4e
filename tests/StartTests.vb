' The start and its settings.
Public Class StartTests
    ''' <summary>
    ''' VB strings have no escapes, so \n is two plain characters here and the asserts swap it for
    ''' vbLf; the written INI must match this text exactly, key order and the True on the HUD key
    ''' included.
    ''' </summary>
    Private Const Defaults As String = "[General]\nACTIVE=true\nReload_Anim=true\nActive_HGuns_HUD=True\n" &
        "[G0_Anims]\nShot_speed=2.0\nReload_shooting_speed=0.4\nReload_shooting_delay=2000\nReload_idle_speed=0.5\n" &
        "[G1_Anims]\nShot_speed=2.0\nReload_shooting_speed=1.1\nReload_shooting_delay=2000\nReload_idle_speed=1.1\n" &
        "[G2_Anims]\nShot_speed=2.0\nReload_shooting_speed=1.1\nReload_shooting_delay=500\nReload_idle_speed=1.1\n" &
        "[G3_Anims]\nShot_speed=2.2\nReload_shooting_speed=0.4\nReload_shooting_delay=1500\nReload_idle_speed=0.5\n" &
        "[Ammo_Config]\nG0_Ammo=100\nG1_Ammo=100\nG2_Ammo=100\nG3_Ammo=100\n"

    <Fact>
    Public Sub FirstStartWritesTheDefaultsAndASecondReadsThemBack()
        Dim folder = NewGame()
        Dim first = Play(folder, "tick")

        ' One tick of an active script with no pad polls buttons 7 and 17 and shows nothing else.
        Assert.Equal("IS_BUTTON_PRESSED 0 7\nIS_BUTTON_PRESSED 0 17\n".Replace("\n", vbLf), first)
        Assert.Equal(Defaults.Replace("\n", vbLf), File.ReadAllText(IniOf(folder)))
        ' A second run must read back the file the first wrote, which g3speed's message shows.
        Assert.Contains("PRINT_STRING_WITH_LITERAL_STRING_NOW STRING 0.5 2000 1", Play(folder, "console g3speed"))
    End Sub

    <Fact>
    Public Sub AnEmptyValueCountsAsMissing()
        ' ACTIVE and Reload_idle_speed are present but empty, and every other key is missing.
        Dim folder = NewGame("[General]\nACTIVE=\n[G3_Anims]\nReload_idle_speed=\n".Replace("\n", vbLf))
        Dim shown = Play(folder, "tick", "console g3speed")

        ' The poll of button 7 shows the script running, so the empty ACTIVE did not switch it
        ' off.
        Assert.Contains("IS_BUTTON_PRESSED 0 7", shown)
        Assert.Contains("STRING 1 2000 1", shown)
        ' The empty ACTIVE is written back as true.
        Assert.Contains("ACTIVE=true" & vbLf, File.ReadAllText(IniOf(folder)))
    End Sub
End Class
