' Stand-in for the game itself as the script hook shows it, namespace GTA: not the game. It keeps
' only the state the script reads (the player, the weapons held, objects, keys, the pad) and shows
' what the game would do as text on standard output, one line a call.
Namespace GTA

    ''' <summary>Valued as the ids that the script gives these weapons.</summary>
    Public Enum Weapon
        Unarmed = 0
        Handgun_Glock = 7
        Handgun_DesertEagle = 9
        HANDGUN_CAL50 = 23
        HANDGUN_COMBAT_PISTOL = 25
    End Enum

    ''' <summary>One weapon of a ped, which compares with = and &lt;&gt; against GTA.Weapon.</summary>
    Public Class PedWeapon
        Public ID As Weapon
        Public Ammo As Integer
        Public AmmoInClip As Integer
        Public MaxAmmoInClip As Integer

        Public Shared Operator =(ByVal held As PedWeapon, ByVal id As Weapon) As Boolean
            Return held.ID = id
        End Operator

        Public Shared Operator <>(ByVal held As PedWeapon, ByVal id As Weapon) As Boolean
            Return held.ID <> id
        End Operator
    End Class

    Public Class WeaponCollection
        Public Held As Weapon
        Private ReadOnly All As New Dictionary(Of Weapon, PedWeapon)

        Public Function Item(ByVal id As Weapon) As PedWeapon
            If Not All.ContainsKey(id) Then All(id) = New PedWeapon With {.ID = id}
            Return All(id)
        End Function

        Public ReadOnly Property Current As PedWeapon
            Get
                Return Item(Held)
            End Get
        End Property

        Public ReadOnly Property Glock As PedWeapon
            Get
                Return Item(Weapon.Handgun_Glock)
            End Get
        End Property

        Public ReadOnly Property DesertEagle As PedWeapon
            Get
                Return Item(Weapon.Handgun_DesertEagle)
            End Get
        End Property
    End Class

    Public Class PedAnimation
        Public SetName As String
        Public Name As String

        Public Function isPlaying(ByVal animSet As AnimationSet, ByVal animName As String) As Boolean
            Return animSet.Name = SetName AndAlso animName = Name
        End Function
    End Class

    ''' <summary>The player's ped: it stands at 0 0 0 facing 0 1 0.</summary>
    Public Class Ped
        Public Position As Vector3
        Public Direction As New Vector3(0, 1, 0)
        Public Weapons As New WeaponCollection
        Public Animation As New PedAnimation

        Public Overrides Function ToString() As String
            Return "player"
        End Function
    End Class

    Public Class Player
        Public Character As New Ped
    End Class

    Public Structure Vector3
        Public X, Y, Z As Single

        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Function DistanceTo(ByVal other As Vector3) As Single
            Return Math.Sqrt((X - other.X) ^ 2 + (Y - other.Y) ^ 2 + (Z - other.Z) ^ 2)
        End Function

        Public Shared Operator +(ByVal a As Vector3, ByVal b As Vector3) As Vector3
            Return New Vector3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator
    End Structure

    ''' <summary>A game object, shown by its model name.</summary>
    Public Class [Object]
        Public Model As String
        Public Position As Vector3

        Public Overrides Function ToString() As String
            Return Model
        End Function
    End Class

    Public Class World
        Public Shared Objects As New List(Of [Object])

        ''' <summary>
        ''' Finds only objects added by the object input through CreateObject, where the real hook
        ''' searches the objects present in the game world.
        ''' </summary>
        Public Shared Function GetAllObjects(ByVal model As String) As [Object]()
            Return Objects.FindAll(Function(o) o.Model = model).ToArray
        End Function

        Public Shared Function CreateObject(ByVal model As String, ByVal position As Vector3) As [Object]
            Objects.Add(New [Object] With {.Model = model, .Position = position})
            Return Objects(Objects.Count - 1)
        End Function
    End Class

    Public Class AnimationSet
        Public Name As String

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>A picture, shown by its number in load order from 1.</summary>
    Public Class Texture
        Private Shared Loaded As Integer
        Private ReadOnly Number As Integer

        ''' <summary>
        ''' The bytes are ignored and no picture is made, unlike the real hook; only the shared
        ''' count moves, so each Texture shows as its load number, counted from 1 within one run.
        ''' </summary>
        Public Sub New(ByVal data As Byte())
            Loaded = Loaded + 1
            Number = Loaded
        End Sub

        Public Overrides Function ToString() As String
            Return Number.ToString
        End Function
    End Class

    Public Class Game
        Public Shared Player As New Player
        Public Shared KeysHeld As New HashSet(Of Keys)
        Private Shared Scale As Single = 1.0F

        ''' <summary>
        ''' True only for keys put down with the hold input and not yet freed, where the real hook
        ''' reads the keyboard.
        ''' </summary>
        Public Shared Function isKeyPressed(ByVal key As Keys) As Boolean
            Return KeysHeld.Contains(key)
        End Function

        Public Shared Property TimeScale As Single
            Get
                Return Scale
            End Get
            Set(ByVal value As Single)
                Scale = value
                Show("TimeScale", value)
            End Set
        End Property
    End Class

    Public Class Graphics
        Public Sub DrawSprite(ByVal texture As Texture, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByVal rotation As Single, ByVal color As Color)
            Show("DrawSprite", texture, x, y, width, height, rotation, color.Name)
        End Sub

        Public Sub DrawRectangle(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByVal color As Color)
            Show("DrawRectangle", x, y, width, height, color.Name)
        End Sub

        Public Sub DrawText(ByVal text As String, ByVal x As Single, ByVal y As Single, ByVal color As Color)
            Show("DrawText", text, x, y, color.Name)
        End Sub
    End Class

End Namespace

Namespace GTA.Native

    Public Class Pointer
        Public Value As Object

        Public Sub New(ByVal type As Type)
            Value = Activator.CreateInstance(type)
        End Sub

        Public Sub SetValue(ByVal value As Object)
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value.ToString
        End Function
    End Class

    ''' <summary>
    ''' Shows each native. Those whose answer or effect the script reads back act on the stand-in's
    ''' state; the others are only shown.
    ''' </summary>
    Public Class [Function]
        Public Shared Sub [Call](ByVal name As String, ByVal ParamArray args As Object())
            [Call](Of Object)(name, args)
        End Sub

        ''' <summary>
        ''' A native not listed below answers Nothing, which comes back as the default of T, such as
        ''' False or 0, where the real hook returns the game's answer.
        ''' </summary>
        Public Shared Function [Call](Of T)(ByVal name As String, ByVal ParamArray args As Object()) As T
            Dim answer As Object = Nothing
            Show(name, args)
            Select Case name
                Case "IS_USING_CONTROLLER"
                    answer = Pad
                Case "IS_BUTTON_PRESSED"
                    answer = Buttons.Contains(args(1))
                Case "IS_BUTTON_JUST_PRESSED"
                    answer = JustPressed.Contains(args(1))
                Case "GET_POSITION_OF_ANALOGUE_STICKS"
                    For i = 0 To 3
                        args(i + 1).SetValue(Sticks(i))
                    Next
                Case "GIVE_WEAPON_TO_CHAR"
                    args(0).Weapons.Held = args(1)
                    args(0).Weapons.Current.Ammo = args(2)
                Case "SET_CHAR_AMMO"
                    args(0).Weapons.Item(args(1)).Ammo = args(2)
            End Select
            Return answer
        End Function
    End Class

End Namespace
