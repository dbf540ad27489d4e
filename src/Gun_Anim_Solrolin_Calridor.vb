' Adds animated handgun models and a weapon-selection tray to the game through a script that the
' host ticks every 10 ms. Each tick reads mouse and controller input. Firing plays a shot clip on
' the gun objects within 2 units of the player, an empty clip triggers a load clip, and the reload
' input plays a reload clip. The ok_shot and ok_rld flags pass control between the shot and load
' steps. Opening the tray halves game speed, the per-frame drawing handler paints it from
' guns_tray, Weapon_Slot and the Next_/Prev_ flags, and closing it gives the chosen weapon with
' its stored ammo. Speeds, delays and ammo counts are read from settings in the constructor, and
' ammo counts are written back to Gun_Anim.ini as they change.
Imports System.Math
Imports GTA
Imports GTA.Native
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO
Imports NAudio.Wave


''' <summary>
''' Inherits Script so the host calls the Tick, KeyDown, PerFrameDrawing and ConsoleCommand handlers
''' below; all state lives in instance fields shared by those handlers.
''' </summary>
Public Class Gun_Anim_Solrolin_Calridor
    Inherits Script

    ''' <summary>
    ''' Relative path used by ReadINI, WriteINI and checkIniExists; ReadIniString and ReadIniKey go
    ''' through the host's Settings object instead.
    ''' </summary>
    Dim iniFile As String = ".\Scripts\Gun_Anim.ini"
    ''' <summary>
    ''' Win32 import that copies the value of lpKeyName in section lpAppName into lpReturnedString,
    ''' or lpDefault when the key is absent, writing at most nSize characters.
    ''' </summary>
    Private Declare Auto Function GetPrivateProfileString Lib "Kernel32" Alias "GetPrivateProfileString" ( _
ByVal lpAppName As String, _
             ByVal lpKeyName As String, _
            ByVal lpDefault As String, _
    ByVal lpReturnedString As System.Text.StringBuilder, _
           ByVal nSize As Integer, _
            ByVal lpFileName As String) As Integer

    ' Sets the content of a property in the specified section in the INI file
    Private Declare Auto Function WritePrivateProfileString Lib "Kernel32" Alias "WritePrivateProfileString" ( _
           ByVal lpAppName As String, _
            ByVal lpKeyName As String, _
             ByVal lpString As String, _
          ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' The animation methods use these same names for their For Each loop variables, so those loops
    ''' declare locals that shadow these fields rather than assigning them.
    ''' </summary>
    Dim G0_Object As GTA.Object
    Dim G1_Object As GTA.Object
    Dim G2_Object As GTA.Object
    Dim G3_Object As GTA.Object
    ''' <summary>
    ''' Model names searched by World.GetAllObjects; index N pairs with the GN_ clip names, speeds
    ''' and ammo fields below and with Weapon_Slot N+1.
    ''' </summary>
    Dim G0_Model As String = "w_glock"
    Dim G1_Model As String = "w_eagle"
    Dim G2_Model As String = "w_e1_cz75"
    Dim G3_Model As String = "w_e2_eagle"
    ''' <summary>
    ''' Animation set holding every GN_ clip; PLAY_OBJECT_ANIM and SET_OBJECT_ANIM_SPEED both take
    ''' this set name alongside the clip name.
    ''' </summary>
    Dim AnimSet_Weapons As String = "Weapon_Anim"
    ''' <summary>
    ''' Created lazily by whichever animation method first needs it; its Exists check gates the
    ''' request_anims call.
    ''' </summary>
    Dim animSet As AnimationSet
    Dim animSet_handgun As AnimationSet
    Dim animSet_Deagle As AnimationSet
    Dim Nshot As String = "fire"
    ''' <summary>
    ''' Clip names in the gun@handgun set that general_tick checks on the player character; while
    ''' either plays, the held gun's ammo is saved.
    ''' </summary>
    Dim Tk_gun As String = "unholster"
    Dim tkoff_gun As String = "holster"
    Dim G0_Shot As String = "G0_shot"
    Dim G0_Load As String = "G0_load"
    Dim G0_Empy As String = "G0_empy"
    Dim G0_Reload As String = "G0_reload"

    ''' <summary>
    ''' G1 and G2 share the same clip names, so the two guns differ only in model, speed settings
    ''' and ammo.
    ''' </summary>
    Dim G1_Shot As String = "shot2"
    Dim G1_Load As String = "load2"
    Dim G1_Empy As String = "empy2"
    Dim G1_Reload As String = "reload2"

    Dim G2_Shot As String = "shot2"
    Dim G2_Load As String = "load2"
    Dim G2_Empy As String = "empy2"
    Dim G2_Reload As String = "reload2"

    ''' <summary>
    ''' G3 has no empty-clip name; its load step uses G3_Load.
    ''' </summary>
    Dim G3_Shot As String = "eagle_shot"
    Dim G3_Load As String = "eagle_Load"
    Dim G3_Reload As String = "eagle_Reload"


    Dim idle As String = "idle"
    ''' <summary>
    ''' Toggle counter for the Left-key slow-down: 0 means normal speed and any value above 0 means
    ''' halved. Example: the first Left press sets 0.5 and press 1, and the next sets 1.0 and press
    ''' 0.
    ''' </summary>
    Dim press As Integer = 0
    Dim myanim_time As Double
    Dim shooting As Boolean = False
    Dim dummy_gun As GTA.Object
    ''' <summary>
    ''' Set by the gunslow console command; the Left key changes Game.TimeScale only while this is
    ''' true.
    ''' </summary>
    Dim slow_time As Boolean = False

    ''' <summary>
    ''' Raw settings text; New switches the matching Boolean on only for the exact text it compares
    ''' against.
    ''' </summary>
    Dim active_chk As String
    Dim active_DW As String
    ''' <summary>
    ''' Master switch read by general_tick and general_keyDown, toggled at run time by the gunanim
    ''' command.
    ''' </summary>
    Dim active As Boolean = False

    ''' <summary>
    ''' When true, general_tick calls load_Anim on every tick; the notreload command flips it.
    ''' </summary>
    Dim rld_active As Boolean = False
    Dim rld_chk As String
    ''' <summary>
    ''' Handshake between Shot_ANim and load_Anim. ok_rld becomes 1 after a shot clip plays and arms
    ''' the Glock and Desert Eagle load steps. ok_shot is 1 only while a load step waits, and
    ''' Shot_ANim plays nothing during that window.
    ''' </summary>
    Dim ok_shot As Integer
    Dim ok_rld As Integer

    ''' <summary>
    ''' The _shot_sp, _load_sp and _rld_sp fields are playback rates passed to SET_OBJECT_ANIM_SPEED
    ''' for the shot, load and reload clips; _load_delay is the Wait in milliseconds after a load
    ''' clip starts.
    ''' </summary>
    Dim G0_shot_sp As Double
    Dim G0_load_sp As Double
    Dim G0_load_delay As Integer = 0
    Dim G0_rld_sp As Double

    Dim G1_shot_sp As Double
    Dim G1_load_sp As Double
    Dim G1_load_delay As Integer = 0
    Dim G1_rld_sp As Double

    Dim G2_shot_sp As Double
    Dim G2_load_sp As Double
    Dim G2_load_delay As Integer = 0
    Dim G2_rld_sp As Double

    Dim G3_shot_sp As Double
    Dim G3_load_sp As Double
    Dim G3_load_delay As Integer = 0
    Dim G3_rld_sp As Double

    ''' <summary>
    ''' Enables the tray; keyboard and controller tray input are handled only while this is true.
    ''' </summary>
    Dim weapon_HUD As Boolean = False
    Dim weapon_HUD_chk As String

    ''' <summary>
    ''' True while the tray is open; Q/E and the bumper buttons cycle Weapon_Slot only then.
    ''' </summary>
    Dim Weapon_Bag As Boolean = False
    ''' <summary>
    ''' Selected tray slot from 0 to 4: 0 puts the character unarmed, and 1 to 4 map to guns G0 to
    ''' G3. Next_Gun and Prev_Gun wrap it at both ends.
    ''' </summary>
    Dim Weapon_Slot As Integer = 0

    ''' <summary>
    ''' Stored total ammo per gun, seeded from settings in New. Weapon_Ammo and general_tick refresh
    ''' it from the held weapon, and Weapon_select hands it back to the weapon.
    ''' </summary>
    Dim G0_Ammo As Integer = 0
    Dim G1_Ammo As Integer = 0
    Dim G2_Ammo As Integer = 0
    Dim G3_Ammo As Integer = 0

    Dim G0_0_Ammo As Integer = 0
    Dim G1_0_Ammo As Integer = 0
    Dim G2_0_Ammo As Integer = 0
    Dim G3_0_Ammo As Integer = 0

    ''' <summary>
    ''' Text snapshots taken by Gun_Bag on each open and close; the drawing handler shows these, so
    ''' the counts on screen do not change while the tray stays open.
    ''' </summary>
    Dim G0_Current_ammo As String
    Dim G1_Current_ammo As String
    Dim G2_Current_ammo As String
    Dim G3_Current_ammo As String

    Dim Gun_N_txt As Texture
    Dim Gun_0_txt As Texture
    Dim Gun_1_txt As Texture
    Dim Gun_2_txt As Texture
    Dim Gun_3_txt As Texture

    Dim guns_tray0_txt As Texture
    Dim guns_tray1_txt As Texture
    Dim guns_tray2_txt As Texture
    Dim guns_tray3_txt As Texture

    Dim guns_tray_e0_txt As Texture
    Dim guns_tray_e1_txt As Texture
    Dim guns_tray_e2_txt As Texture

    Dim Empy_Warning_txt As Texture

    Dim Gun_0 As Integer = 0
    Dim Gun_1 As Integer = 0
    Dim Gun_2 As Integer = 0
    Dim Gun_3 As Integer = 0
    ''' <summary>
    ''' 1 while the tray is drawn; GraphicsEventHandler draws nothing while it is 0.
    ''' </summary>
    Dim guns_tray As Integer = 0

    ''' <summary>
    ''' Chooses the hint text. It becomes true on any tick where the game reports controller use,
    ''' and false after any keyboard tray key.
    ''' </summary>
    Dim xpad As Boolean = False

    ''' <summary>
    ''' Direction of the last tray move; the drawing handler picks its Next_ or Prev_ layout from
    ''' these, starting on the Next_ layout.
    ''' </summary>
    Dim Next_ As Boolean = True
    Dim Prev_ As Boolean = False

    ''' <summary>
    ''' Seeds the setting with def when it is missing or empty, then returns the stored text. The
    ''' seeded value reaches disk only when Settings.Save runs, which New does after all the reads.
    ''' </summary>
    Private Function ReadIniString(ByVal opt As String, ByVal cat As String, ByVal def As String) As String
        If Settings.GetValueString(opt, cat, "") = "" Then Settings.SetValue(opt, cat, def)
        Return Settings.GetValueString(opt, cat, def)
    End Function

    ''' <summary>
    ''' Same seeding rule as ReadIniString, for key bindings.
    ''' </summary>
    Private Function ReadIniKey(ByVal opt As String, ByVal cat As String, ByVal def As Keys) As Keys
        If Settings.GetValueString(opt, cat, "") = "" Then Settings.SetValue(opt, cat, def)
        Return Settings.GetValueKey(opt, cat, def)
    End Function

    Public Sub New()

        ' Ticks run every 10 ms; a Wait inside a tick holds this script for that long, so the
        ' longer Waits below stretch the gap between ticks.
        Me.Interval = 10
        active_chk = ReadIniString("ACTIVE", "General", "")
        ' This key is read straight from iniFile through ReadINI rather than Settings, with an
        ' empty default. If it is missing, the text stays empty and the key is written with 'True'
        ' below, but weapon_HUD is decided from this earlier read, so the tray stays off until the
        ' next start.
        weapon_HUD_chk = ReadINI("Active_HGuns_HUD", "General", "")
        rld_chk = ReadIniString("Reload_Anim", "General", "")
        ' Double.Parse reads the INI's dot-decimal text whatever the system culture, and throws on
        ' text it cannot read. That stops the constructor, so the whole script fails to start.
        G0_shot_sp = Double.Parse(ReadIniString("Shot_speed", "G0_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)
        G0_load_sp = Double.Parse(ReadIniString("Reload_shooting_speed", "G0_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)
        ' The delay fields are Integer, so the parsed Double is converted implicitly and rounded
        ' to the nearest whole number with ties to even: '2000' gives 2000 and '2.5' gives 2.
        G0_load_delay = Double.Parse(ReadIniString("Reload_shooting_delay", "G0_Anims", "1"), Globalization.CultureInfo.InvariantCulture)
        G0_rld_sp = Double.Parse(ReadIniString("Reload_idle_speed", "G0_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)

        G1_shot_sp = Double.Parse(ReadIniString("Shot_speed", "G1_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)
        G1_load_sp = Double.Parse(ReadIniString("Reload_shooting_speed", "G1_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)
        G1_load_delay = Double.Parse(ReadIniString("Reload_shooting_delay", "G1_Anims", "1"), Globalization.CultureInfo.InvariantCulture)
        G1_rld_sp = Double.Parse(ReadIniString("Reload_idle_speed", "G1_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)

        G2_shot_sp = Double.Parse(ReadIniString("Shot_speed", "G2_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)
        G2_load_sp = Double.Parse(ReadIniString("Reload_shooting_speed", "G2_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)
        G2_load_delay = Double.Parse(ReadIniString("Reload_shooting_delay", "G2_Anims", "1"), Globalization.CultureInfo.InvariantCulture)
        G2_rld_sp = Double.Parse(ReadIniString("Reload_idle_speed", "G2_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)

        G3_shot_sp = Double.Parse(ReadIniString("Shot_speed", "G3_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)
        G3_load_sp = Double.Parse(ReadIniString("Reload_shooting_speed", "G3_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)
        G3_load_delay = Double.Parse(ReadIniString("Reload_shooting_delay", "G3_Anims", "1"), Globalization.CultureInfo.InvariantCulture)
        G3_rld_sp = Double.Parse(ReadIniString("Reload_idle_speed", "G3_Anims", "1.0"), Globalization.CultureInfo.InvariantCulture)

        ' Integer.Parse uses the current culture and throws on text such as '1.0' or '100.5',
        ' which stops the constructor.
        G0_Ammo = Integer.Parse(ReadIniString("G0_Ammo", "Ammo_Config", "1"))
        G1_Ammo = Integer.Parse(ReadIniString("G1_Ammo", "Ammo_Config", "1"))
        G2_Ammo = Integer.Parse(ReadIniString("G2_Ammo", "Ammo_Config", "1"))
        G3_Ammo = Integer.Parse(ReadIniString("G3_Ammo", "Ammo_Config", "1"))

        ' Writes back the defaults seeded by ReadIniString above.
        Settings.Save()

        ' Makes sure iniFile exists before the WriteINI calls below.
        checkIniExists()

        ' Each check reads the host Settings, but the default is written through WriteINI into
        ' iniFile.
        If Settings.GetValueString("ACTIVE", "General", "") = "" Then WriteINI("ACTIVE", "General", "true")
        If weapon_HUD_chk = "" Then WriteINI("Active_HGuns_HUD", "General", "True")


        If Settings.GetValueString("Reload_Anim", "General", "") = "" Then WriteINI("Reload_Anim", "General", "true")

        ' A setting still equal to the seed 1.0 (or 1 for delays) is replaced in iniFile with a
        ' per-gun tuned value, so a value deliberately set to 1.0 is replaced on every start. The
        ' speed fields were parsed above and are not reassigned, so on that run G0_shot_sp stays
        ' 1.0 while the file now holds 2.0.
        If Settings.GetValueFloat("Shot_speed", "G0_Anims", "1.0") = 1.0 Then WriteINI("Shot_speed", "G0_Anims", "2.0")
        If Settings.GetValueFloat("Reload_shooting_speed", "G0_Anims", "1.0") = 1.0 Then WriteINI("Reload_shooting_speed", "G0_Anims", "0.4")
        If Settings.GetValueInteger("Reload_shooting_delay", "G0_Anims", "1") = 1 Then WriteINI("Reload_shooting_delay", "G0_Anims", "2000")
        If Settings.GetValueFloat("Reload_idle_speed", "G0_Anims", "1.0") = 1.0 Then WriteINI("Reload_idle_speed", "G0_Anims", "0.5")

        If Settings.GetValueFloat("Shot_speed", "G1_Anims", "1.0") = 1.0 Then WriteINI("Shot_speed", "G1_Anims", "2.0")
        If Settings.GetValueFloat("Reload_shooting_speed", "G1_Anims", "1.0") = 1.0 Then WriteINI("Reload_shooting_speed", "G1_Anims", "1.1")
        If Settings.GetValueInteger("Reload_shooting_delay", "G1_Anims", "1") = 1 Then WriteINI("Reload_shooting_delay", "G1_Anims", "2000")
        If Settings.GetValueFloat("Reload_idle_speed", "G1_Anims", "1.0") = 1.0 Then WriteINI("Reload_idle_speed", "G1_Anims", "1.1")

        If Settings.GetValueFloat("Shot_speed", "G2_Anims", "1.0") = 1.0 Then WriteINI("Shot_speed", "G2_Anims", "2.0")
        If Settings.GetValueFloat("Reload_shooting_speed", "G2_Anims", "1.0") = 1.0 Then WriteINI("Reload_shooting_speed", "G2_Anims", "1.1")
        If Settings.GetValueInteger("Reload_shooting_delay", "G2_Anims", "1") = 1 Then WriteINI("Reload_shooting_delay", "G2_Anims", "500")
        If Settings.GetValueFloat("Reload_idle_speed", "G2_Anims", "1.0") = 1.0 Then WriteINI("Reload_idle_speed", "G2_Anims", "1.1")

        If Settings.GetValueFloat("Shot_speed", "G3_Anims", "1.0") = 1.0 Then WriteINI("Shot_speed", "G3_Anims", "2.2")
        If Settings.GetValueFloat("Reload_shooting_speed", "G3_Anims", "1.0") = 1.0 Then WriteINI("Reload_shooting_speed", "G3_Anims", "0.4")
        If Settings.GetValueInteger("Reload_shooting_delay", "G3_Anims", "1") = 1 Then WriteINI("Reload_shooting_delay", "G3_Anims", "1500")
        If Settings.GetValueFloat("Reload_idle_speed", "G3_Anims", "1.0") = 1.0 Then WriteINI("Reload_idle_speed", "G3_Anims", "0.5")

        ' Unlike the speeds, the ammo seeds also update the field, so a first run starts each gun
        ' with 100 rounds; a saved count of exactly 1 is treated as unset and also becomes 100.
        If Settings.GetValueInteger("G0_Ammo", "Ammo_Config", "1") = 1 Then WriteINI("G0_Ammo", "Ammo_Config", "100") : G0_Ammo = 100
        If Settings.GetValueInteger("G1_Ammo", "Ammo_Config", "1") = 1 Then WriteINI("G1_Ammo", "Ammo_Config", "100") : G1_Ammo = 100
        If Settings.GetValueInteger("G2_Ammo", "Ammo_Config", "1") = 1 Then WriteINI("G2_Ammo", "Ammo_Config", "100") : G2_Ammo = 100
        If Settings.GetValueInteger("G3_Ammo", "Ammo_Config", "1") = 1 Then WriteINI("G3_Ammo", "Ammo_Config", "100") : G3_Ammo = 100

        ' Only the exact lower-case text 'true' turns active and rld_active on; 'True' or 'TRUE'
        ' leave them off.
        If Settings.GetValueString("ACTIVE", "General", "") = "true" Then active = True

        If Settings.GetValueString("Reload_Anim", "General", "") = "true" Then rld_active = True

        ' The HUD key is compared the other way round: only the exact 'True' turns it on.
        If weapon_HUD_chk = "True" Then weapon_HUD = True

        ' Load Icons guns, bag Etc
        Gun_N_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\Gun_N.png"))
        ' File.ReadAllBytes throws if any of these images is missing, which stops the constructor
        ' and so the whole script.
        Gun_0_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\Gun_0.png"))
        Gun_1_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\Gun_1.png"))
        Gun_2_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\Gun_2.png"))
        Gun_3_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\Gun_3.png"))

        ' selector_0 is the tray background drawn on every frame while the tray is open;
        ' selector_1 to 3 and the effect images are per-slot highlights chosen by the drawing
        ' handler.
        guns_tray0_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\selector_0.png"))
        guns_tray1_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\selector_1.png"))
        guns_tray2_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\selector_2.png"))
        guns_tray3_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\selector_3.png"))

        guns_tray_e0_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\selector_effect0.png"))
        guns_tray_e1_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\selector_effect1.png"))
        guns_tray_e2_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\selector_effect2.png"))


        Empy_Warning_txt = New Texture(System.IO.File.ReadAllBytes(".\scripts\Gun_Anim\img\Empy_Warning.png"))


        ' Both handshake flags start clear, so the first shot can play and no load step is armed.
        ok_shot = 0
        ok_rld = 0
        animSet_Deagle = New AnimationSet("gun@deagle")
        ' Used only to test whether the character is playing the holster or unholster clip in
        ' general_tick.
        animSet_handgun = New AnimationSet("gun@handgun")
    End Sub

    ''' <summary>
    ''' Plays the shot clip on every object of the held gun's model within 2 units of the player, so
    ''' a matching gun model lying nearby animates too. The branch follows the current weapon, and
    ''' any other weapon does nothing.
    ''' </summary>
    Public Sub Shot_ANim()
        ''''' GLOCK SHOT '''''

        If Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_GLOCK Then
            ' A clip of 1 plays no shot clip; the last round is left to load_Anim, which reacts
            ' once the clip reads 0. Example: firing with 2 in the clip plays the shot, and firing
            ' with 1 does not.
            If Player.Character.Weapons.Current.AmmoInClip > 1 Then

                ' The set is created and requested only while Exists reports it absent, so
                ' request_anims is not sent on every shot.
                If Not Exists(animSet) Then
                    animSet = New AnimationSet(AnimSet_Weapons)
                    GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
                End If

                ' This runs on every tick the fire input is held, and each pass blocks at least
                ' 100 ms per matching object, which paces repeats of the clip.
                For Each G0_Object As GTA.Object In World.GetAllObjects(G0_Model)

                    ' Any exception, such as one from an object removed between the search and the
                    ' native call, is dropped and the loop moves on to the next object.
                    Try
                        If G0_Object.Position.DistanceTo(Player.Character.Position) < 2 Then


                            If ok_shot = 0 Then

                                ' Wait(0) yields once to the game before the native calls.
                                Wait(0)
                                ' Starts the clip and then sets its speed; the speed call names
                                ' the same object, clip and set, so it has to follow
                                ' PLAY_OBJECT_ANIM.
                                GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G0_Object, G0_Shot, AnimSet_Weapons, 1000.0, 0, 1)
                                GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G0_Object, G0_Shot, AnimSet_Weapons, G0_shot_sp)

                                Wait(100)
                                ' Arms the load step: the Glock and Desert Eagle branches of
                                ' load_Anim play the load clip only after this.
                                ok_rld = 1


                            End If

                        End If
                    Catch ex As Exception

                    End Try

                Next
            End If
        ElseIf Player.Character.Weapons.Current = GTA.Weapon.Handgun_DesertEagle Then

            ' Same flow as the Glock branch, using the G1 model, clip and speed.
            If Player.Character.Weapons.Current.AmmoInClip > 1 Then

                If Not Exists(animSet) Then
                    animSet = New AnimationSet(AnimSet_Weapons)
                    GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
                End If

                For Each G1_Object As GTA.Object In World.GetAllObjects(G1_Model)

                    Try
                        If G1_Object.Position.DistanceTo(Player.Character.Position) < 2 Then

                            If ok_shot = 0 Then

                                Wait(0)

                                GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G1_Object, G1_Shot, AnimSet_Weapons, 1000.0, 0, 1)
                                GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G1_Object, G1_Shot, AnimSet_Weapons, G1_shot_sp)


                                Wait(100)
                                ok_rld = 1

                            End If
                        End If
                    Catch ex As Exception

                    End Try

                Next
            End If
        ElseIf Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_COMBAT_PISTOL Then

            ' Same flow with the G2 names; the empty Else below does nothing while a load step
            ' holds ok_shot at 1.
            If Player.Character.Weapons.Current.AmmoInClip > 1 Then

                If Not Exists(animSet) Then
                    animSet = New AnimationSet(AnimSet_Weapons)
                    GTA.Native.Function.Call("request_anims", AnimSet_Weapons)

                End If

                For Each G2_Object As GTA.Object In World.GetAllObjects(G2_Model)

                    Try
                        If G2_Object.Position.DistanceTo(Player.Character.Position) < 2 Then

                            If ok_shot = 0 Then

                                Wait(0)

                                GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G2_Object, G2_Shot, AnimSet_Weapons, 1000.0, 0, 1)
                                GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G2_Object, G2_Shot, AnimSet_Weapons, G2_shot_sp)


                                Wait(100)
                                ok_rld = 1

                            Else


                            End If
                        End If
                    Catch ex As Exception

                    End Try

                Next
            End If
        ElseIf Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_CAL50 Then

            ' Same flow with the G3 names.
            If Player.Character.Weapons.Current.AmmoInClip > 1 Then

                If Not Exists(animSet) Then
                    animSet = New AnimationSet(AnimSet_Weapons)
                    GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
                End If

                For Each G3_Object As GTA.Object In World.GetAllObjects(G3_Model)

                    Try
                        If G3_Object.Position.DistanceTo(Player.Character.Position) < 2 Then

                            If ok_shot = 0 Then


                                Wait(0)

                                GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G3_Object, G3_Shot, AnimSet_Weapons, 1000.0, 0, 1)
                                GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G3_Object, G3_Shot, AnimSet_Weapons, G3_shot_sp)


                                Wait(100)
                                ok_rld = 1


                            Else


                            End If
                        End If
                    Catch ex As Exception

                    End Try

                Next

            End If

        End If


    End Sub

    ''' <summary>
    ''' Plays the load clip on nearby gun objects once the held gun's clip is empty but reserve ammo
    ''' remains. general_tick calls it on every tick while rld_active is true.
    ''' </summary>
    Public Sub load_Anim()
        If Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_GLOCK Then
            ' Reads the Glock's own weapon slot rather than Current; the outer test already
            ' ensures both refer to the same weapon.
            If Player.Character.Weapons.Glock.AmmoInClip = 0 AndAlso Player.Character.Weapons.Glock.Ammo > 0 Then
                If Not Exists(animSet) Then
                    animSet = New AnimationSet(AnimSet_Weapons)
                    GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
                End If

                For Each G0_Object As GTA.Object In World.GetAllObjects(G0_Model)

                    If G0_Object.Position.DistanceTo(Player.Character.Position) < 2 Then
                        Try
                            ' Plays only after a shot clip has set ok_rld, so one load follows a
                            ' run of shots. ok_shot blocks Shot_ANim during the delay. ok_rld is
                            ' cleared before the Wait so a later tick does not replay the clip
                            ' while the clip count stays at 0.
                            If ok_rld = 1 Then

                                ok_shot = 1
                                GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G0_Object, G0_Load, AnimSet_Weapons, 1000.0, 0, 1)
                                GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G0_Object, G0_Load, AnimSet_Weapons, G0_load_sp)
                                ok_rld = 0
                                ' Holds the script for the configured delay, for example 2000 ms
                                ' with the tuned Glock value; ok_shot then reopens Shot_ANim.
                                Wait(G0_load_delay)
                                ok_shot = 0
                            End If
                        Catch ex As Exception

                        End Try

                    End If
                Next
            End If
        ElseIf Player.Character.Weapons.Current = GTA.Weapon.Handgun_DesertEagle Then

            ' Same as the Glock branch, using the Desert Eagle slot and the G1 names.
            If Player.Character.Weapons.DesertEagle.AmmoInClip = 0 AndAlso Player.Character.Weapons.DesertEagle.Ammo > 0 Then

                If Not Exists(animSet) Then
                    animSet = New AnimationSet(AnimSet_Weapons)
                    GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
                End If

                For Each G1_Object As GTA.Object In World.GetAllObjects(G1_Model)

                    If G1_Object.Position.DistanceTo(Player.Character.Position) < 2 Then
                        Try
                            If ok_rld = 1 Then

                                ok_shot = 1
                                GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G1_Object, G1_Load, AnimSet_Weapons, 1000.0, 0, 1)
                                GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G1_Object, G1_Load, AnimSet_Weapons, G1_load_sp)
                                ok_rld = 0
                                Wait(G1_load_delay)
                                ok_shot = 0

                            End If
                        Catch ex As Exception

                        End Try

                    End If

                Next
            End If
        ElseIf Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_COMBAT_PISTOL Then

            ' This branch is gated by ok_shot rather than ok_rld. The load clip therefore plays
            ' again on each tick that finds the clip at 0 with reserve left, with G2_load_delay
            ' between plays.
            If Player.Character.Weapons.Current.AmmoInClip = 0 AndAlso Player.Character.Weapons.Current.Ammo > 0 Then

                If Not Exists(animSet) Then
                    animSet = New AnimationSet(AnimSet_Weapons)
                    GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
                End If

                For Each G2_Object As GTA.Object In World.GetAllObjects(G2_Model)

                    If G2_Object.Position.DistanceTo(Player.Character.Position) < 2 Then

                        Try
                            If ok_shot = 0 Then
                                ok_shot = 1

                                GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G2_Object, G2_Load, AnimSet_Weapons, 1000.0, 0, 1)
                                GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G2_Object, G2_Load, AnimSet_Weapons, G2_load_sp)
                                ok_rld = 0
                                Wait(G2_load_delay)
                                ok_shot = 0
                            Else

                            End If
                        Catch ex As Exception

                        End Try

                    End If
                Next
            End If
        ElseIf Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_CAL50 Then


            ' Uses the same ok_shot gate as the G2 branch, so this clip also repeats while the
            ' clip stays empty.
            If Player.Character.Weapons.Current.AmmoInClip = 0 AndAlso Player.Character.Weapons.Current.Ammo > 0 Then

                If Not Exists(animSet) Then
                    animSet = New AnimationSet(AnimSet_Weapons)
                    GTA.Native.Function.Call("request_anims", AnimSet_Weapons)

                End If

                For Each G3_Object As GTA.Object In World.GetAllObjects(G3_Model)

                    If G3_Object.Position.DistanceTo(Player.Character.Position) < 2 Then

                        Try
                            If ok_shot = 0 Then
                                ok_shot = 1

                                GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G3_Object, G3_Load, AnimSet_Weapons, 1000.0, 0, 1)

                                GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G3_Object, G3_Load, AnimSet_Weapons, G3_load_sp)


                                ok_rld = 0

                                Wait(G3_load_delay)
                                ok_shot = 0


                            Else


                            End If
                        Catch ex As Exception

                        End Try

                    End If

                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Plays the reload clip on nearby objects of the held gun's model; the R key and controller
    ''' button 17 call it. Nothing here touches ok_shot or ok_rld.
    ''' </summary>
    Public Sub Reload_Anim()
        ' Skips when the clip is already full or the total ammo is 1 or less, so a full clip or a
        ' single remaining round plays nothing.
        If Player.Character.Weapons.Current.MaxAmmoInClip = Player.Character.Weapons.Current.AmmoInClip OrElse Player.Character.Weapons.Current.Ammo <= 1 Then Exit Sub

        ' Unlike Shot_ANim and load_Anim, the branches test no clip count; the exit above covers
        ' all four guns.
        If Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_GLOCK Then

            If Not Exists(animSet) Then
                animSet = New AnimationSet(AnimSet_Weapons)
                GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
            End If

            For Each G0_Object As GTA.Object In World.GetAllObjects(G0_Model)

                If G0_Object.Position.DistanceTo(Player.Character.Position) < 2 Then

                    Try
                        ' The clip restarts on each call, because nothing tracks whether a reload
                        ' clip is already playing.
                        GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G0_Object, G0_Reload, AnimSet_Weapons, 1000.0, 0, 1)
                        GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G0_Object, G0_Reload, AnimSet_Weapons, G0_rld_sp)

                    Catch ex As Exception

                    End Try

                End If

            Next

        ElseIf Player.Character.Weapons.Current = GTA.Weapon.Handgun_DesertEagle Then

            If Not Exists(animSet) Then
                animSet = New AnimationSet(AnimSet_Weapons)
                GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
            End If


            For Each G1_Object As GTA.Object In World.GetAllObjects(G1_Model)

                If G1_Object.Position.DistanceTo(Player.Character.Position) < 2 Then

                    Try
                        GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G1_Object, G1_Reload, AnimSet_Weapons, 1000.0, 0, 1)
                        GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G1_Object, G1_Reload, AnimSet_Weapons, G1_rld_sp)
                    Catch ex As Exception

                    End Try

                End If


            Next

        ElseIf Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_COMBAT_PISTOL Then

            If Not Exists(animSet) Then
                animSet = New AnimationSet(AnimSet_Weapons)
                GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
            End If


            For Each G2_Object As GTA.Object In World.GetAllObjects(G2_Model)

                If G2_Object.Position.DistanceTo(Player.Character.Position) < 2 Then

                    Try
                        GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G2_Object, G2_Reload, AnimSet_Weapons, 1000.0, 0, 1)
                        GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G2_Object, G2_Reload, AnimSet_Weapons, G2_rld_sp)
                    Catch ex As Exception

                    End Try
                End If


            Next

        ElseIf Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_CAL50 Then

            If Not Exists(animSet) Then
                animSet = New AnimationSet(AnimSet_Weapons)
                GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
            End If


            For Each G3_Object As GTA.Object In World.GetAllObjects(G3_Model)

                If G3_Object.Position.DistanceTo(Player.Character.Position) < 2 Then

                    Try
                        GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G3_Object, G3_Reload, AnimSet_Weapons, 1000.0, 0, 1)

                        GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G3_Object, G3_Reload, AnimSet_Weapons, G3_rld_sp)
                    Catch ex As Exception

                    End Try
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Applies the tray choice when the tray closes: it first saves the held gun's ammo, then gives
    ''' the weapon for Weapon_Slot with its stored count.
    ''' </summary>
    Private Sub Weapon_select()
        ' Must run first so the gun being put away has its count stored before another weapon is
        ' given.
        Weapon_Ammo()

        ' Slot 0 gives the weapon with numeric id 0 and ammo 1, unless the character is already
        ' unarmed.
        If Weapon_Slot = 0 Then ' nothing
            If Player.Character.Weapons.Current <> GTA.Weapon.Unarmed Then
                Native.Function.Call("GIVE_WEAPON_TO_CHAR", Player.Character, 0, 1, 1)
            End If


        ElseIf Weapon_Slot = 1 AndAlso Player.Character.Weapons.Current <> GTA.Weapon.HANDGUN_GLOCK AndAlso G0_Ammo > 0 Then  'Glock

            ' Gives the Glock's weapon id with the stored count, then SET_CHAR_AMMO sets the total
            ' to that same count. If the Glock is already held or its stored ammo is 0, the empty
            ' branch that follows catches the case and nothing changes.
            Native.Function.Call("GIVE_WEAPON_TO_CHAR", Player.Character, 7, G0_Ammo, 1)
            Native.Function.Call("SET_CHAR_AMMO", Player.Character, 7, G0_Ammo)

        ElseIf Weapon_Slot = 1 AndAlso (Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_GLOCK OrElse G0_Ammo <= 0) Then

        ElseIf Weapon_Slot = 2 AndAlso Player.Character.Weapons.Current <> GTA.Weapon.Handgun_DesertEagle AndAlso G1_Ammo > 0 Then  'DESERT EAGLE

            ' Same give-then-set pair for the Desert Eagle, using G1_Ammo.
            Native.Function.Call("GIVE_WEAPON_TO_CHAR", Player.Character, 9, G1_Ammo, 1)
            Native.Function.Call("SET_CHAR_AMMO", Player.Character, 9, G1_Ammo)

        ElseIf Weapon_Slot = 2 AndAlso (Player.Character.Weapons.Current = GTA.Weapon.Handgun_DesertEagle OrElse G1_Ammo <= 0) Then

        ElseIf Weapon_Slot = 3 AndAlso Player.Character.Weapons.Current <> GTA.Weapon.HANDGUN_COMBAT_PISTOL AndAlso G2_Ammo > 0 Then  'CZ75

            ' Same pair for slot 3, using G2_Ammo.
            Native.Function.Call("GIVE_WEAPON_TO_CHAR", Player.Character, 25, G2_Ammo, 1)
            Native.Function.Call("SET_CHAR_AMMO", Player.Character, 25, G2_Ammo)

        ElseIf Weapon_Slot = 3 AndAlso (Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_COMBAT_PISTOL OrElse G2_Ammo <= 0) Then

        ElseIf Weapon_Slot = 4 AndAlso Player.Character.Weapons.Current <> GTA.Weapon.HANDGUN_CAL50 AndAlso G3_Ammo > 0 Then  'HANDGUN_CAL50 So E2_EAGLE

            ' Same pair for slot 4, using G3_Ammo.
            Native.Function.Call("GIVE_WEAPON_TO_CHAR", Player.Character, 23, G3_Ammo, 1)
            Native.Function.Call("SET_CHAR_AMMO", Player.Character, 23, G3_Ammo)

        ElseIf Weapon_Slot = 4 AndAlso (Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_CAL50 OrElse G3_Ammo <= 0) Then

        End If
    End Sub

    ''' <summary>
    ''' Copies the held gun's total ammo into its GN_Ammo field and writes it to iniFile, ignoring
    ''' other weapons. It runs on tray close and while the holster or unholster clip plays.
    ''' </summary>
    Private Sub Weapon_Ammo()

        If Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_GLOCK Then
            G0_Ammo = Player.Character.Weapons.Current.Ammo
            WriteINI("G0_Ammo", "Ammo_Config", CType(G0_Ammo, String))

        ElseIf Player.Character.Weapons.Current = GTA.Weapon.Handgun_DesertEagle Then
            G1_Ammo = Player.Character.Weapons.Current.Ammo
            WriteINI("G1_Ammo", "Ammo_Config", CType(G1_Ammo, String))

        ElseIf Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_COMBAT_PISTOL Then
            G2_Ammo = Player.Character.Weapons.Current.Ammo
            WriteINI("G2_Ammo", "Ammo_Config", CType(G2_Ammo, String))

        ElseIf Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_CAL50 Then
            G3_Ammo = Player.Character.Weapons.Current.Ammo
            WriteINI("G3_Ammo", "Ammo_Config", CType(G3_Ammo, String))

        End If

    End Sub

    ''' <summary>
    ''' Shows smsg on screen for time milliseconds through the game's text-print native.
    ''' </summary>
    Private Sub msgEx(ByVal smsg As String, ByVal time As Integer)
        GTA.Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", smsg, time, 1)
    End Sub


    ''' <summary>
    ''' Keyboard input, all ignored while active is false.
    ''' </summary>
    Private Sub general_keyDown(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles MyBase.KeyDown

        If active Then

            ' Plays the reload clip whenever R goes down, whatever the tray state.
            If e.Key = Keys.R Then Reload_Anim()


            ' Left toggles between half speed and normal, but only while gunslow mode is on; press
            ' records which state is current.
            If slow_time Then
                If e.Key = Keys.Left Then
                    If press = 0 Then
                        Game.TimeScale = 0.5F
                        press = press + 1
                        msgEx("TIME SPEED X 0.5", 2000)
                    ElseIf press > 0 Then
                        Game.TimeScale = 1.0F
                        press = 0
                        msgEx("TIME SPEED Normal", 2000)
                    End If
                End If
            End If

            If weapon_HUD = True Then

                ' CapsLock opens or closes the tray and switches the hint to the keyboard text.
                If e.Key = Keys.CapsLock Then
                    xpad = False
                    Gun_Bag()
                End If

                If Weapon_Bag = True Then

                    ' Q and E step the slot only while the tray is open; the weapon itself changes
                    ' only when the tray closes.
                    If e.Key = Keys.Q Then
                        xpad = False
                        Prev_Gun()
                    End If

                    If e.Key = Keys.E Then
                        xpad = False
                        Next_Gun()
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs every 10 ms while active. It fires shot and reload clips from input, runs the load
    ''' step, handles controller tray input and keeps the stored ammo counts current.
    ''' </summary>
    Private Sub general_tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Tick

        If active = True Then

            ' The mouse button and controller button 7 each call Shot_ANim, so holding both on one
            ' tick runs it twice.
            If Game.isKeyPressed(System.Windows.Forms.Keys.LButton) Then
                Shot_ANim()
            End If

            If GTA.Native.Function.Call(Of Boolean)("IS_BUTTON_PRESSED", 0, 7) Then
                Shot_ANim()
            End If

            ' Controller button 17 is tested with IS_BUTTON_PRESSED, so the reload clip replays on
            ' every tick while the button is held and the clip is not full.
            If GTA.Native.Function.Call(Of Boolean)("IS_BUTTON_PRESSED", 0, 17) Then
                Reload_Anim()
            End If


            If rld_active = True Then
                load_Anim()
            End If

            If weapon_HUD = True Then

                ' Controller tray input. Button 9 uses JUST_PRESSED, so holding it toggles the
                ' tray once. Buttons 6 and 4 are the numbers XControls names BUTTON_BUMPER_RIGHT
                ' and BUTTON_BUMPER_LEFT.
                If GTA.Native.Function.Call(Of Boolean)("IS_USING_CONTROLLER") = True Then

                    If GTA.Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 9) = True Then
                        Gun_Bag()
                    End If

                    If Weapon_Bag = True Then

                        ' Next wins: if both buttons are newly pressed on the same tick, only
                        ' Next_Gun runs.
                        If GTA.Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 6) = True Then
                            Next_Gun()
                        ElseIf GTA.Native.Function.Call(Of Boolean)("IS_BUTTON_JUST_PRESSED", 0, 4) = True Then
                            Prev_Gun()
                        End If

                    End If

                    ' Switches the hint to the controller text on any tick where the game reports
                    ' controller use.
                    If xpad = False Then
                        xpad = True
                    End If

                End If

            End If


            ' A total of exactly 1 stores 0 for that gun and writes it out, so the tray shows the
            ' gun as empty and Weapon_select will not hand it back. Example: a Glock with 1 round
            ' left saves G0_Ammo = 0.
            If Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_GLOCK AndAlso Player.Character.Weapons.Current.Ammo = 1 Then
                G0_Ammo = 0
                WriteINI("G0_Ammo", "Ammo_Config", CType(G0_Ammo, String))
            ElseIf Player.Character.Weapons.Current = GTA.Weapon.Handgun_DesertEagle AndAlso Player.Character.Weapons.Current.Ammo = 1 Then
                G1_Ammo = 0
                WriteINI("G1_Ammo", "Ammo_Config", CType(G1_Ammo, String))
            ElseIf Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_COMBAT_PISTOL AndAlso Player.Character.Weapons.Current.Ammo = 1 Then
                G2_Ammo = 0
                WriteINI("G2_Ammo", "Ammo_Config", CType(G2_Ammo, String))
            ElseIf Player.Character.Weapons.Current = GTA.Weapon.HANDGUN_CAL50 AndAlso Player.Character.Weapons.Current.Ammo = 1 Then
                G3_Ammo = 0
                WriteINI("G3_Ammo", "Ammo_Config", CType(G3_Ammo, String))
            End If


            ' Holstering or drawing a handgun saves the held gun's ammo; this runs on every tick
            ' the clip plays, writing iniFile each time.
            If Player.Character.Animation.isPlaying(animSet_handgun, Tk_gun) OrElse Player.Character.Animation.isPlaying(animSet_handgun, tkoff_gun) Then
                Weapon_Ammo()
            End If

        End If

    End Sub


    ''' <summary>
    ''' Opens or closes the tray, playing the pop-up sound either way. Opening halves game speed;
    ''' closing restores it, waits, then applies the chosen slot through Weapon_select.
    ''' </summary>
    Private Sub Gun_Bag()

        ' Snapshots the counts shown by the drawing handler; they are not refreshed until the next
        ' open or close.
        G0_Current_ammo = G0_Ammo.ToString
        G1_Current_ammo = G1_Ammo.ToString
        G2_Current_ammo = G2_Ammo.ToString
        G3_Current_ammo = G3_Ammo.ToString

        'call sound
        Dim sound As New WaveChannel32(New WaveFileReader(".\scripts\Gun_Anim\SND\PopUp.wav"))
        ' A fresh reader and output are built on every call and disposed in both branches after a
        ' 100 ms lead and 140 ms of playback; those Waits hold the script.
        Dim sound_Out As New DirectSoundOut
        ' Weapon_Bag picks the branch, and each call flips it.
        If Weapon_Bag = False Then
            Weapon_Bag = True
            guns_tray = 1
            sound.Volume = 0.7F
            sound_Out.Init(sound)
            Wait(100)
            sound_Out.Play()
            ' Halves game speed while the tray is open; closing sets it back to 1.0.
            Game.TimeScale = 0.5F
            Wait(140)
            sound_Out.Stop()
            sound_Out.Dispose()
            sound.Dispose()

        ElseIf Weapon_Bag = True Then
            Weapon_Bag = False

            sound.Volume = 0.7F
            sound_Out.Init(sound)
            Wait(100)
            sound_Out.Play()
            guns_tray = 0
            ' Closing always restores TimeScale 1.0, which also undoes a slow-down set with the
            ' Left key. general_keyDown's press counter is not updated here.
            Game.TimeScale = 1.0F
            Wait(140)
            sound_Out.Stop()
            sound_Out.Dispose()
            sound.Dispose()
            Wait(200)
            ' Called after the sound and a further 200 ms Wait, so the weapon changes about 440 ms
            ' (100 + 140 + 200) after the tray closes.
            Weapon_select()

        End If
    End Sub

    ''' <summary>
    ''' Moves the selection one slot forward, wrapping from 4 to 0, and marks the Next_ layout for
    ''' drawing. Example: 2 becomes 3 and 4 becomes 0. The sound holds the script about 552 ms (100
    ''' + 452).
    ''' </summary>
    Private Sub Next_Gun()
        Prev_ = False
        Next_ = True
        Dim sound As New WaveChannel32(New WaveFileReader(".\scripts\Gun_Anim\SND\Next_Prev.wav"))
        Dim sound_Out As New DirectSoundOut
        Weapon_Slot = Weapon_Slot + 1
        If Weapon_Slot > 4 Then Weapon_Slot = 0

        sound.Volume = 0.8F
        sound_Out.Init(sound)
        Wait(100)
        sound_Out.Play()
        Wait(452)
        sound_Out.Stop()
        sound_Out.Dispose()
        sound.Dispose()

    End Sub
    ''' <summary>
    ''' Moves the selection one slot back, wrapping from 0 to 4, and marks the Prev_ layout.
    ''' Example: 1 becomes 0 and 0 becomes 4.
    ''' </summary>
    Private Sub Prev_Gun()
        Prev_ = True
        Next_ = False
        Dim sound As New WaveChannel32(New WaveFileReader(".\scripts\Gun_Anim\SND\Next_Prev.wav"))
        Dim sound_Out As New DirectSoundOut

        If Weapon_Slot > 0 Then
            Weapon_Slot = Weapon_Slot - 1
        ElseIf Weapon_Slot = 0 Then
            Weapon_Slot = 4
        End If

        sound.Volume = 0.8F
        sound_Out.Init(sound)
        Wait(100)
        sound_Out.Play()
        Wait(452)
        sound_Out.Stop()
        sound_Out.Dispose()
        sound.Dispose()

    End Sub


    ''' <summary>
    ''' Draws a translucent black strip at a fixed x of 530, 1200 wide and 11 below y. The text then
    ''' goes on top twice: black 2 pixels down and right as a shadow, then yellow. The x argument
    ''' moves only the text.
    ''' </summary>
    Private Sub drawTextWithEffect(ByVal e As GraphicsEventArgs, ByVal text As String, ByVal x As Double, ByVal y As Double)
        e.Graphics.DrawRectangle(530.0F, y + 11, 1200.0F, 20.0F, Color.FromArgb(100, 0, 0, 0))

        e.Graphics.DrawText(text, x + 2, y + 2, Color.Black)
        e.Graphics.DrawText(text, x, y, Color.Yellow)
    End Sub

    ''' <summary>
    ''' Same shadowed yellow text without the strip; used for the ammo counts over the tray.
    ''' </summary>
    Private Sub drawTextWithEffect2(ByVal e As GraphicsEventArgs, ByVal text As String, ByVal x As Double, ByVal y As Double)

        e.Graphics.DrawText(text, x + 2, y + 2, Color.Black)
        e.Graphics.DrawText(text, x, y, Color.Yellow)
    End Sub


    ''' <summary>
    ''' Controller helper holding pointers for the analogue stick positions and the button numbers
    ''' passed to IS_BUTTON_PRESSED.
    ''' </summary>
    Public Class XControls
        ''' <summary>
        ''' GET_POSITION_OF_ANALOGUE_STICKS fills these in UpdateAnalogueSticksData; New zeroes
        ''' them.
        ''' </summary>
        Public leftSitck_x As New Native.Pointer(GetType(Integer))
        Public leftSitck_y As New Native.Pointer(GetType(Integer))
        Public rightStick_x As New Native.Pointer(GetType(Integer))
        Public rightStick_y As New Native.Pointer(GetType(Integer))
        Public BUTTON_BACK As Short = 13
        Public BUTTON_START As Short = 12
        Public BUTTON_X As Short = 14
        Public BUTTON_Y As Short = 15
        Public BUTTON_A As Short = 16
        Public BUTTON_B As Short = 17
        Public BUTTON_DPAD_UP As Short = 8
        Public BUTTON_DPAD_DOWN As Short = 9
        Public BUTTON_DPAD_LEFT As Short = 10
        Public BUTTON_DPAD_RIGHT As Short = 11
        Public BUTTON_TRIGGER_LEFT As Short = 5
        Public BUTTON_TRIGGER_RIGHT As Short = 7
        Public BUTTON_BUMPER_LEFT As Short = 4
        Public BUTTON_BUMPER_RIGHT As Short = 6
        Public BUTTON_STICK_LEFT As Short = 18
        Public BUTTON_STICK_RIGHT As Short = 19
        ''' <summary>
        ''' Counter advanced by isButtonDown; UpdateAnalogueSticksData reads the sticks only while
        ''' it is above 0.
        ''' </summary>
        Public PacketNumber As Integer = 0
        Public Sub New()
            leftSitck_x.SetValue(0)
            leftSitck_y.SetValue(0)
            rightStick_x.SetValue(0)
            rightStick_y.SetValue(0)
            PacketNumber = 1
        End Sub
        Public Function usingController() As Boolean

            Return Native.Function.Call(Of Boolean)("IS_USING_CONTROLLER")
        End Function
        ''' <summary>
        ''' Reads all four stick values into the pointers, but only while a controller is in use and
        ''' PacketNumber is positive.
        ''' </summary>
        Public Sub UpdateAnalogueSticksData(Optional ByVal control_number As Short = 0)
            If usingController() AndAlso PacketNumber > 0 Then
                Native.Function.Call("GET_POSITION_OF_ANALOGUE_STICKS", CInt(control_number), leftSitck_x, leftSitck_y, rightStick_x, rightStick_y)
            End If
        End Sub
        ''' <summary>
        ''' Returns the button state only while a controller is in use, and false otherwise. It also
        ''' advances PacketNumber, which wraps: 9999 plus 1 gives 10000, which is reset to 0, so the
        ''' next stick update is skipped until another button query raises the counter to 1.
        ''' </summary>
        Public Function isButtonDown(ByVal button As Short, Optional ByVal control_number As Short = 0) As Boolean
            If usingController() Then
                PacketNumber = PacketNumber + 1
                If PacketNumber > 9999 Then PacketNumber = 0
                Return Native.Function.Call(Of Boolean)("IS_BUTTON_PRESSED", CInt(control_number), CInt(button))
            End If
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Reads key_name from section_name of iniFile into a 500-character buffer, so longer values
    ''' come back cut off; default_value is returned when the key is absent.
    ''' </summary>
    Private Function ReadINI(key_name As String, section_name As String, default_value As String) As String
        Dim returned_string As New System.Text.StringBuilder(500)

        ' on en appelle la fonction win32   
        GetPrivateProfileString(section_name, key_name, default_value, returned_string, 500, iniFile)

        Return returned_string.ToString
    End Function

    ' Sub useful to write in ini file
    Private Sub WriteINI(key_name As String, section_name As String, value As String)
        ' on appelle la fonction.. sans return

        WritePrivateProfileString(section_name, key_name, value, iniFile)
    End Sub

    ''' <summary>
    ''' Creates an empty iniFile when none exists and closes it at once so the Win32 writes can open
    ''' it; the script then pauses 100 ms.
    ''' </summary>
    Private Sub checkIniExists()
        If Not System.IO.File.Exists(iniFile) Then
            System.IO.File.CreateText(iniFile).Dispose()
            Wait(100)
        End If
    End Sub

    ''' <summary>
    ''' Per-frame drawing of the tray while guns_tray is 1: background, title and hint, then the
    ''' highlight image, three gun icons and the ammo text for the current slot. Slots 1 to 4 with
    ''' stored ammo of 0 draw the empty highlight plus the warning image instead.
    ''' </summary>
    Sub GraphicsEventHandler(ByVal sender As Object, ByVal e As GraphicsEventArgs) Handles MyBase.PerFrameDrawing

        If guns_tray = 1 Then

            ' All tray sprites share an alpha of 150 out of 255, so the game stays visible behind
            ' them.
            e.Graphics.DrawSprite(guns_tray0_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))
            drawTextWithEffect(e, "<-Handguns Tray->", 980, 730)

            If xpad = True Then
                drawTextWithEffect(e, "Press Left/Right Bumper X-pad Controller", 800, 750)
            Else
                drawTextWithEffect(e, "Press Q / E Keys", 800, 750)
            End If

            ' The Next_ and Prev_ layouts differ in which highlight image and icon row each slot
            ' shows, and slot 0 looks the same either way. Example: slot 2 with ammo uses
            ' selector_3 after E but selector_2 after Q.
            If Next_ = True Then

                If Weapon_Slot = 0 Then
                    e.Graphics.DrawSprite(guns_tray1_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    e.Graphics.DrawSprite(Gun_N_txt, 1150.0F, 705.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_0_txt, 1210.0F, 635.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_1_txt, 1300.0F, 610.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))


                ElseIf Weapon_Slot = 1 Then
                    If G0_Ammo > 0 Then
                        e.Graphics.DrawSprite(guns_tray2_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    Else
                        e.Graphics.DrawSprite(guns_tray_e1_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))
                        e.Graphics.DrawSprite(Empy_Warning_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    End If

                    e.Graphics.DrawSprite(Gun_N_txt, 1150.0F, 710.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_0_txt, 1210.0F, 630.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_1_txt, 1300.0F, 610.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    ' The ammo text position depends on slot and direction: slot 1 draws at (1200,
                    ' 650), and slots 2 to 4 on the Next_ layout at (1283, 605).
                    drawTextWithEffect2(e, G0_Current_ammo, 1200, 650)
                ElseIf Weapon_Slot = 2 Then
                    If G1_Ammo > 0 Then
                        e.Graphics.DrawSprite(guns_tray3_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    Else
                        e.Graphics.DrawSprite(guns_tray_e2_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))
                        e.Graphics.DrawSprite(Empy_Warning_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    End If

                    e.Graphics.DrawSprite(Gun_N_txt, 1150.0F, 710.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_0_txt, 1210.0F, 635.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_1_txt, 1300.0F, 605.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    drawTextWithEffect2(e, G1_Current_ammo, 1283, 605)


                ElseIf Weapon_Slot = 3 Then
                    If G2_Ammo > 0 Then
                        e.Graphics.DrawSprite(guns_tray3_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    Else
                        e.Graphics.DrawSprite(guns_tray_e2_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))
                        e.Graphics.DrawSprite(Empy_Warning_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    End If

                    e.Graphics.DrawSprite(Gun_0_txt, 1150.0F, 710.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_1_txt, 1210.0F, 645.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_2_txt, 1300.0F, 590.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    drawTextWithEffect2(e, G2_Current_ammo, 1283, 605)

                ElseIf Weapon_Slot = 4 Then
                    If G3_Ammo > 0 Then
                        e.Graphics.DrawSprite(guns_tray3_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    Else
                        e.Graphics.DrawSprite(guns_tray_e2_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))
                        e.Graphics.DrawSprite(Empy_Warning_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    End If

                    e.Graphics.DrawSprite(Gun_1_txt, 1150.0F, 720.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_2_txt, 1210.0F, 640.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_3_txt, 1300.0F, 585.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    drawTextWithEffect2(e, G3_Current_ammo, 1283, 605)

                End If

                ' -------------------------------------------------------------------------------
            ElseIf Prev_ = True Then
                If Weapon_Slot = 0 Then
                    e.Graphics.DrawSprite(guns_tray1_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    e.Graphics.DrawSprite(Gun_N_txt, 1150.0F, 705.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_0_txt, 1210.0F, 635.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_1_txt, 1300.0F, 610.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))


                ElseIf Weapon_Slot = 1 Then
                    If G0_Ammo > 0 Then
                        e.Graphics.DrawSprite(guns_tray2_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    Else
                        e.Graphics.DrawSprite(guns_tray_e1_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))
                        e.Graphics.DrawSprite(Empy_Warning_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    End If

                    e.Graphics.DrawSprite(Gun_N_txt, 1150.0F, 710.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_0_txt, 1210.0F, 630.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_1_txt, 1300.0F, 610.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    drawTextWithEffect2(e, G0_Current_ammo, 1200, 650)
                ElseIf Weapon_Slot = 2 Then
                    If G1_Ammo > 0 Then
                        e.Graphics.DrawSprite(guns_tray2_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    Else
                        e.Graphics.DrawSprite(guns_tray_e1_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))
                        e.Graphics.DrawSprite(Empy_Warning_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    End If

                    e.Graphics.DrawSprite(Gun_0_txt, 1150.0F, 710.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_1_txt, 1210.0F, 635.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_2_txt, 1300.0F, 605.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    drawTextWithEffect2(e, G1_Current_ammo, 1200, 650)
                ElseIf Weapon_Slot = 3 Then
                    If G2_Ammo > 0 Then
                        e.Graphics.DrawSprite(guns_tray2_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    Else
                        e.Graphics.DrawSprite(guns_tray_e1_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))
                        e.Graphics.DrawSprite(Empy_Warning_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    End If

                    e.Graphics.DrawSprite(Gun_1_txt, 1150.0F, 720.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_2_txt, 1210.0F, 630.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_3_txt, 1300.0F, 590.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    drawTextWithEffect2(e, G2_Current_ammo, 1200, 650)

                ElseIf Weapon_Slot = 4 Then

                    If G3_Ammo > 0 Then
                        e.Graphics.DrawSprite(guns_tray3_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    Else
                        e.Graphics.DrawSprite(guns_tray_e2_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))
                        e.Graphics.DrawSprite(Empy_Warning_txt, 1230.0F, 650.0F, 300.0F, 250.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    End If

                    e.Graphics.DrawSprite(Gun_1_txt, 1150.0F, 720.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_2_txt, 1210.0F, 640.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))
                    e.Graphics.DrawSprite(Gun_3_txt, 1300.0F, 580.0F, 128.0F, 90.0F, 0, Color.FromArgb(150, 255, 255, 255))

                    drawTextWithEffect2(e, G3_Current_ammo, 1283, 605)

                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Console commands: playo7 plays the G2 load clip as a test, and the others flip run-time
    ''' switches or show G3_rld_sp.
    ''' </summary>
    Private Sub console_CMD(ByVal sender As Object, ByVal e As ConsoleEventArgs) Handles MyBase.ConsoleCommand
        If e.Command = "playo7" Then
            msgEx("Starting", 2000)
            If Not Exists(animSet) Then
                animSet = New AnimationSet(AnimSet_Weapons)
                GTA.Native.Function.Call("request_anims", AnimSet_Weapons)
                msgEx("set de animacion listo", 2000)
            End If

            For Each G2_Object As GTA.Object In World.GetAllObjects(G2_Model)

                Try
                    ' Objects come from GetAllObjects; a new cz75 object is created in front of
                    ' the player only for one that Exists reports gone.
                    If Not Exists(G2_Object) Then

                        G2_Object = World.CreateObject("w_e1_cz75", Player.Character.Position + Player.Character.Direction)
                    End If

                    ' Passes 1 as the fifth argument, where the other PLAY_OBJECT_ANIM calls pass
                    ' 0.
                    GTA.Native.Function.Call("PLAY_OBJECT_ANIM", G2_Object, G2_Load, AnimSet_Weapons, 1000.0, 1, 1)
                    msgEx("rodando animacion ", 2000)
                    GTA.Native.Function.Call("SET_OBJECT_ANIM_SPEED", G2_Object, G2_Load, AnimSet_Weapons, G2_load_sp)
                    msgEx("rodando animacion vel", 2000)

                Catch ex As Exception

                End Try

            Next

        End If


        ' Turns the script's input handling on or off. An open tray stays drawn, because guns_tray
        ' is not touched here.
        If e.Command = "gunanim" Then
            If active = False Then
                active = True

            Else
                active = False
            End If
        End If

        ' gunslow enables the Left-key time toggle. Turning it off leaves Game.TimeScale as it is,
        ' so a halved speed returns to normal only when the tray closes.
        If e.Command = "gunslow" Then
            If slow_time = False Then
                slow_time = True
                msgEx("Slow mode active", 1000)
            Else
                slow_time = False
                msgEx("Slow mode Deactivated", 1000)
            End If
        End If

        ' Flips rld_active whatever its current value, so this command turns the load step on as
        ' well as off.
        If e.Command = "notreload" Then
            If rld_active = False Then
                rld_active = True
            Else
                rld_active = False
            End If
        End If

        ' Shows the parsed G3 reload speed for two seconds.
        If e.Command = "g3speed" Then
            msgEx(G3_rld_sp.ToString, 2000)
        End If

    End Sub

End Class
